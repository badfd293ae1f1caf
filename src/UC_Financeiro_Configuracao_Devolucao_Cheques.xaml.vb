' A WPF user control for editing the settings used when returning deposited checks, bound to a
' configuration controller passed in by the caller. The constructor fixes the controller's default
' chart-of-accounts entry for check returns, then makes the controller the DataContext. On the
' first Loaded, a dirty checker starts watching the controls, earlier settings are loaded, and the
' account search box gets focus. The save button is enabled only while the checker reports
' changes, and a save persists, logs and restarts the checker. Leaving through Back or Escape asks
' for confirmation, discards controller edits, logs and hides the screen with an animation.
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Financeiro_Configuracao_Devolucao_Cheques

#Region "Propriedades/Atributos"
    Dim _Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2

    Private WithEvents _DChecker As DirtyChecker

    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            Return _Controlador_Configuracao
        End Get
    End Property
    ''' <summary>
    ''' Devolve a Tela Pai - retorna nada de Não Encontrar ou não estiver preenchido
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_Financeiro_Minha_Lista_Devolucao_Depositados
        Get
            ' The parent screen is found by walking up the visual tree once and then cached; if it
            ' is not found, the field stays Nothing and the lookup runs again on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Financeiro_Minha_Lista_Devolucao_Depositados)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property
    Dim _Tela_Pai As Tela_Financeiro_Minha_Lista_Devolucao_Depositados
#End Region

#Region "Construtor"

    Public Sub New(ByVal Controlador As Classe_Financeiro_Contas_Configuracoes_v2)
        InitializeComponent()

        _DChecker = New DirtyChecker
        ' The checker tracks only the controls inside Grid_Raiz.
        _DChecker.Container = Grid_Raiz

        ' This changes the caller's controller before it becomes the DataContext, so bindings see
        ' the fixed check-return account from the start.
        Controlador.Plano_Contas_Receita_Despesa_Padrao = Enumerador.Financeiro.Plano_Contas3_Fixos.Devolucao_de_Cheque_a_compensar
        _Controlador_Configuracao = Controlador

        Me.DataContext = _Controlador_Configuracao
    End Sub

#End Region

#Region "Métodos"
#Region "Métodos Visuais"
    Private Sub B_Ajuda_Plano_Contas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Plano_Contas.MouseUp
        ' A new popup is created only when none exists or the previous one is closed, so repeated
        ' clicks do not stack popups.
        If _Popup_Ajuda_Plano_Contas Is Nothing OrElse _Popup_Ajuda_Plano_Contas.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Popup_Ajuda_Plano_Contas = New Ajuda_Plano_Contas_D_C
            _Popup_Ajuda_Plano_Contas.Mostrar(Me, B_Ajuda_Plano_Contas)
        End If
    End Sub
    Private Sub B_Voltar_Click() Handles B_Voltar.Click 'Fecha a tela atual
        ' If the user declines while changes are pending, nothing is discarded and the screen
        ' stays open.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ' Pending edits are dropped so the controller does not keep unsaved values after the
        ' screen is hidden.
        _Controlador_Configuracao.Cancela_Alteracoes()

        Log.Escrever(Modulo.Financeiro, Telas.Configuracao_Devolucao_Cheques, Acao_BASICO.Saiu)

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub
#End Region

#Region "Métodos da Classe"
    Dim _carregado As Boolean
    Private Sub UC_Financeiro_Configuracao_Devolucao_Cheques_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree, and this flag keeps
        ' the setup to one run.
        If _carregado Then Exit Sub
        _carregado = True

        _DChecker.Start()

        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()

        Text_Busca_Varias_Contas.Focus()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The F2 shortcut checks this same enabled state before saving.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Controlador_Configuracao.Salvar_Configuracoes(False)

        Log.Escrever(Modulo.Financeiro, Telas.Configuracao_Devolucao_Cheques, Acao_INTERMEDIARIO.Alterou, "Alterou as configurações")
        ' Starting the checker again after saving makes the saved values the new comparison point.
        _DChecker.Start()
    End Sub

    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The event is marked handled up front and released only in the Else branch, so only F2
        ' and Escape are consumed.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Moving focus to the button first takes focus off the current input, so
                    ' bindings that update on lost focus push their value before the save.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                ' Escape goes through the same confirmation and cleanup path as the Back button.
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#End Region

    Dim _Popup_Ajuda_Plano_Contas As Ajuda_Plano_Contas_D_C

    ''' <summary>
    ''' Mostra a Tela de Busca de Contas 
    ''' </summary>
    Private Sub Busca_Credito_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Busca_Varias_Contas.Clicou_Lupa
        Dim _Thick As New Thickness
        ' This needs the control to sit under a Tela_Financeiro_Minha_Lista_Devolucao_Depositados,
        ' because otherwise Tela_Pai is Nothing when Tela_Raiz is read. The box's current text is
        ' passed in as the starting search term.
        Controlador_Configuracao.Detalhe_Plano_Contas3_Debito.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 3 - Busca",
                                                                     Text_Busca_Varias_Contas, Nothing,
                                                                     Text_Busca_Varias_Contas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                                     _Thick, Text_Busca_Varias_Contas, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Somente_Borda_Top,
                                                                     Nothing, 0, True, True, True, "")
    End Sub

End Class

' Edits a set of financial configuration values held by a controller passed to the constructor,
' including level-3 chart-of-accounts picks for instalment, cheque and card receipts. A
' DirtyChecker watching Grid_Raiz decides whether B_Gravar is enabled. The checker is started on
' the first Loaded event and restarted after each save. Leaving through B_Voltar or Escape asks
' for confirmation while edits are unsaved, then cancels the controller's changes and hides the
' control. The account searches need the control to be hosted inside an AccountEntryScreen, which
' is found by walking up the visual tree.
Imports System.Windows.Controls
Imports S9_DirtyChecker
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log

Public Class UC_Financeiro_Configuracao_Lancamento_Recebiveis
    ''' <summary>
    ''' Auto-implemented, so its backing field _Controlador_Configuracao is the one the constructor
    ''' assigns.
    ''' </summary>
    ReadOnly Property Controlador_Configuracao As S9_Classes.Classe_Financeiro_Contas_Configuracoes_v2

    Private WithEvents _DChecker As DirtyChecker
    Private B_Ajuda_Varias_Contas_Popup As Ajuda_Plano_de_Contas_Varias_Contas
    Private _Carregou As Boolean
    Private ReadOnly Property Tela_Pai() As AccountEntryScreen
        Get
            ' Walks up the visual tree on first read and caches the result. While no
            ' AccountEntryScreen ancestor exists it stays Nothing, and the lookup repeats on the
            ' next read.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of AccountEntryScreen)(Me, Nothing)
            Return _Tela_Pai
        End Get
    End Property
    Dim _Tela_Pai As AccountEntryScreen
    Private ReadOnly Property Tela_Raiz_Pai() As Grid
        Get
            ' Throws if Tela_Pai is Nothing, so the searches below only work once the control sits
            ' inside an AccountEntryScreen.
            Return Tela_Pai.Tela_Raiz
        End Get
    End Property


    Sub New(ByVal Controlador As S9_Classes.Classe_Financeiro_Contas_Configuracoes_v2)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _DChecker = New DirtyChecker
        ' The container is set here, but tracking only begins in the Loaded handler.
        _DChecker.Container = Grid_Raiz

        _Controlador_Configuracao = Controlador
        ' XAML bindings on this control resolve against the controller.
        Me.DataContext = _Controlador_Configuracao
    End Sub
    ''' <summary>
    ''' If the user declines to discard unsaved edits, nothing is cancelled and the screen stays
    ''' open.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        'Fecha a tela de configurações
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        'Caso de certo seguiremos com o cancelamento da tela
        _Controlador_Configuracao.Cancela_Alteracoes()
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, S9_Classe_Dados.Util.Log.Enum.Telas.Gerenciador_De_Formulario_Fiscal, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Fechou)
        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub
    ''' <summary>
    ''' Opens the level-3 account search for instalment receipts, passing this search box and its
    ''' current text.
    ''' </summary>
    Private Sub Plano_Contas_Manutencao_Pagar_Receber_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Busca_Parcelas.Clicou_Lupa
        Me.Controlador_Configuracao.Detalhe_Plano_Contas3_Recebimento_Parcelamento.Selecionar(Tela_Raiz_Pai, Me.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Text_Busca_Parcelas, Nothing, Text_Busca_Parcelas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Busca_Parcelas, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
    ''' <summary>
    ''' Despite its name, serves the cheque search box and the cheque receipt detail.
    ''' </summary>
    Private Sub Plano_Contas_Cartoes_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Busca_Cheques.Clicou_Lupa
        Me.Controlador_Configuracao.Detalhe_Plano_Contas3_Recebimento_Cheque.Selecionar(Tela_Raiz_Pai, Me.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Text_Busca_Cheques, Nothing, Text_Busca_Cheques.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Busca_Cheques, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
    ''' <summary>
    ''' Despite its name, serves the card search box and the card receipt detail.
    ''' </summary>
    Private Sub Plano_Contas_Cheques_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Busca_Cartoes.Clicou_Lupa
        Me.Controlador_Configuracao.Detalhe_Plano_Contas3_Recebimento_Cartao.Selecionar(Tela_Raiz_Pai, Me.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Text_Busca_Cartoes, Nothing, Text_Busca_Cartoes.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Busca_Cartoes, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub B_Ajuda_Varias_Contas_Click() Handles B_Ajuda_Varias_Contas.MouseUp
        ' A new popup is created only when none exists or the last one was closed, so repeated
        ' clicks never stack popups.
        If B_Ajuda_Varias_Contas_Popup Is Nothing OrElse B_Ajuda_Varias_Contas_Popup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Foi_Fechada Then
            B_Ajuda_Varias_Contas_Popup = New Ajuda_Plano_de_Contas_Varias_Contas
            B_Ajuda_Varias_Contas_Popup.Mostrar(Me, B_Ajuda_Varias_Contas, Nothing)
        End If
    End Sub
    Private Sub UC_Financeiro_Configuracao_Lancamento_Recebiveis_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree, and this flag limits
        ' setup to the first time.
        If _Carregou = True Then Exit Sub
        _Carregou = True

        'Inicia o dirtychecker
        _DChecker.Start()

        'Prepara a tela para aparecer de acordo com o padrao do usuario
        Me.Controlador_Configuracao.Carregar_Configuracoes_Anteriores()
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Saving is offered only while the checker reports edits.
        B_Gravar.IsEnabled = e.Dirty
    End Sub
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Me.Controlador_Configuracao.Salvar_Configuracoes(False)
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, S9_Classe_Dados.Util.Log.Enum.Telas.Gerenciador_De_Formulario_Fiscal, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Grava_Update, "Alterou configurações da tela")
        ' Restarted after saving, as on first load, so the checker watches from the saved values.
        _DChecker.Start()
    End Sub
    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in Case Else, so only F2 and Escape are consumed. F2
        ' is consumed even when saving is disabled.
        e.Handled = True
        Select Case e.Key
            Case System.Windows.Input.Key.F2
                If Me.B_Gravar.IsEnabled = True Then
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar(False)
                End If
            Case System.Windows.Input.Key.Escape
                ' Takes the same path as the back button, including the unsaved-changes prompt.
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
End Class

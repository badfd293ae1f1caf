' A WPF user control for editing the Vale account configuration, bound to the configuration
' controller it is given. The constructor sets the controller's default chart of accounts and
' makes the controller the DataContext. A DirtyChecker watches Grid_Raiz and enables B_Gravar only
' while something is changed. Saving goes through the controller, is logged, and restarts the
' checker. Leaving asks for confirmation when there are changes, cancels them, logs, hides the
' control and then raises Fechou_Tela.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados.Util.Log

Public Class UC_Financeiro_Funcionarios_Vale_Configuracao

    ''' <summary>
    ''' Watches the controls under Grid_Raiz. Its DirtyChanged event is the only thing that sets
    ''' B_Gravar.IsEnabled.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

#Region "Eventos"

    Public Event Fechou_Tela()

#End Region

#Region "Propriedades"

    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2

    ''' <summary>
    ''' Found lazily by walking up the visual tree and cached. If no DockableScreen2 ancestor exists
    ''' yet, Nothing is kept and the lookup runs again on the next access.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As DockableScreen2
        Get
            If _Tela_Pai Is Nothing Then
                'Procura tela pai
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of DockableScreen2)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property
    Dim _Tela_Pai As DockableScreen2

    ''' <summary>
    ''' Requires the control to already sit inside a DockableScreen2, since Tela_Pai is dereferenced
    ''' without a check.
    ''' </summary>
    Private ReadOnly Property Tela_Raiz_Pai As Grid
        Get
            Return Tela_Pai.Tela_Raiz
        End Get
    End Property


#End Region

#Region "Construtor"

    Public Sub New(Controlador As Classe_Financeiro_Contas_Configuracoes_v2)
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Raiz

        ' Sets the Vale default before the controller becomes the DataContext.
        Controlador.Plano_Contas_Receita_Despesa_Padrao = Enumerador.Financeiro.Plano_Contas3_Fixos.Vale

        'Só joga esse controlador ai
        _Controlador_Configuracao = Controlador

        DataContext = _Controlador_Configuracao
    End Sub

#End Region

#Region "Objetos"

#End Region

#Region "Rotinas Públicas"

#End Region

#Region "Rotinas Internas"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Stops here when the user declines to leave with unsaved changes, so nothing is
        ' cancelled, logged or hidden.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        'Cancela qualquer alteração
        _Controlador_Configuracao.Cancela_Alteracoes()

        Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.S9_Sistema, S9_Classe_Dados.Util.Log.Enum.Telas.UC_Financeiro_Funcionarios_Vale_Configuracao, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Fechou_Tela)

        ' Fechou_Tela is raised from the callback given to Ocultar_Tela, not directly here.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    'Eventos da tela
    Private Sub UC_Financeiro_Funcionarios_Vale_Configuracao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static locals are per instance, and Loaded can fire again when the control is re-added
        ' to a tree. The flag keeps the checker start and the configuration load to the first time
        ' only.
        Static _Carregou As Boolean

        If _Carregou = True Then Exit Sub
        _Carregou = True

        _DChecker.Start()

        'Carrega Configurações anteriores no Visual
        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        'Salva Configurações no Banco
        Controlador_Configuracao.Salvar_Configuracoes(False)

        Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.S9_Sistema, S9_Classe_Dados.Util.Log.Enum.Telas.UC_Financeiro_Funcionarios_Vale_Configuracao, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Alterou_Configuracoes_Tela, "Alterou configurações da tela")

        ' Start is called again after saving, as it is on load.
        _DChecker.Start()
    End Sub

    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled up front. Case Else undoes this, so only F2 and Escape are
        ' swallowed.
        e.Handled = True

        Select Case e.Key
            Case Key.F2 'Gravar
                If B_Gravar.IsEnabled = True Then
                    ' Moving focus to the button makes the field being edited lose focus, so a
                    ' default TextBox binding pushes its value before Gravar runs.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.Escape 'Voltar
                ' Escape takes the same confirmation path as the back button.
                B_Voltar_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Plano_Contas_Varias_Contas_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Plano_Contas.Clicou_Lupa
        ' Opens the level-3 chart-of-accounts search over the parent screen's root grid, seeded
        ' with the text already typed in Busca_Plano_Contas.
        Controlador_Configuracao.Detalhe_Plano_Contas3_RecDesp.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 3 - Busca",
                                                                          Busca_Plano_Contas, Nothing, Busca_Plano_Contas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Plano_Contas,
                                                                          False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

#End Region


End Class

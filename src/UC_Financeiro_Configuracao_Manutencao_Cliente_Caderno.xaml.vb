Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports System.Windows
Imports S9_Classes
Imports S9_Classe_Dados.Util.Log
Imports S9_DirtyChecker

''' <summary>
''' Settings screen for customer tab accounts. It binds to the given controller, edits it in place
''' and raises Fechou once it has closed.
''' </summary>
Public Class UC_Financeiro_Configuracao_Manutencao_Cliente_Caderno

    Private WithEvents _DChecker As DirtyChecker
    Private _Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2

    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            Return _Controlador_Configuracao
        End Get
    End Property

    Public Sub New(ByVal Controlador As S9_Classes.Classe_Financeiro_Contas_Configuracoes_v2)

        ' Essa chamada é exigida pelo designer.
        InitializeComponent()
        ' Dirty tracking covers everything under Grid_Raiz. Its DirtyChanged event is the only
        ' thing shown enabling B_Gravar.
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Raiz

        ' Adicione qualquer inicialização após a chamada a InitializeComponent().

        _Controlador_Configuracao = Controlador
        Me.DataContext = _Controlador_Configuracao
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then
            Exit Sub
        End If

        ' Bound fields have already changed the controller, so those edits are undone here before
        ' leaving.
        _Controlador_Configuracao.Cancela_Alteracoes()
        Log.Escrever([Enum].Modulo.FINANCEIRO, [Enum].Telas.CONFIGURACAO_CLIENTE_CADERNO, S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.SAIR)
        ' Fechou is raised from the callback passed to the hide animation, not right away.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou(), False, Nothing)
    End Sub

    Public Event Fechou()

    Private _carregou As Boolean
    Private Sub UC_Financeiro_Configuracao_Manutencao_Cliente_Caderno_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree. Tracking starts and
        ' settings load only the first time.
        If _carregou Then
            Exit Sub
        End If

        _carregou = True
        _DChecker.Start()

        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()


    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Controlador_Configuracao.Salvar_Configuracoes(False)
        Log.Escrever([Enum].Modulo.FINANCEIRO, [Enum].Telas.CONFIGURACAO_CLIENTE_CADERNO, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.ALTERAR, "Alterou as configurações")
        ' Tracking restarts so the values just saved become the new unchanged baseline.
        _DChecker.Start()
    End Sub

    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front. Only F2 and Escape stay handled, and every other key
        ' keeps routing.
        e.Handled = True

        Select Case e.Key
            Case Input.Key.F2
                ' F2 saves only while there are unsaved changes.
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Input.Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select

    End Sub

End Class

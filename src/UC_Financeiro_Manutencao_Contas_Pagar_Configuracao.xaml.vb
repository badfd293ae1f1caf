' A settings screen bound to a configuration controller. The constructor makes the controller the
' DataContext and attaches a DirtyChecker to the root grid. On the first Loaded event it starts
' change tracking and loads the prior settings. Edits toggle the save button through DirtyChanged,
' and saving persists through the controller, logs, and restarts tracking. Leaving asks for
' confirmation when there are unsaved edits, then cancels the controller's changes, logs, and
' hides the screen. F2 and Escape map to save and leave.
Imports System.Windows.Input
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes

Public Class UC_Financeiro_Manutencao_Contas_Pagar_Configuracao

#Region " Declarações "
    Private WithEvents _DChecker As DirtyChecker
    Private _Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
#End Region


#Region "Propriedades "
    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            Return _Controlador_Configuracao
        End Get
    End Property
#End Region

#Region "Construtor "
    Public Sub New(ByVal Controlador As Classe_Financeiro_Contas_Configuracoes_v2)

        InitializeComponent()

        _DChecker = New DirtyChecker
        ' Only controls inside Grid_Raiz are watched for edits.
        _DChecker.Container = Grid_Raiz

        ' ------------------------------------------------------------------
        ' Recebe controlador da tela
        ' ------------------------------------------------------------------
        _Controlador_Configuracao = Controlador
        DataContext = _Controlador_Configuracao

    End Sub
#End Region

#Region "Fechar Janela"
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' If the user declines, the screen stays open and the controller is untouched.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        _Controlador_Configuracao.Cancela_Alteracoes()

        ' Escreve log 
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro__CONTAS__DETALHES, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.FECHAR_TELA_DADOS)

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub
#End Region

#Region " Carregamento da Tela "
    Private Sub UC_Financeiro_Manutencao_Contas_Pagar_Configuracao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' This static local keeps one value per instance, so the setup runs only on the first
        ' Loaded event even if the control reloads.
        Static Carregado As Boolean
        If Carregado Then Exit Sub
        Carregado = True

        _DChecker.Start()

        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()

    End Sub
#End Region

#Region " Dirty Checker "

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled only while unsaved edits exist.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region " Gravação "
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        _Controlador_Configuracao.Salvar_Configuracoes(False)

        ' Escreve log 
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro__CONTAS__DETALHES, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.ALTERAR_DADOS, "Alterou configurações da tela")

        ' Tracking restarts after saving so later edits are compared against the saved values.
        _DChecker.Start()

    End Sub
#End Region

#Region "Funções Gerais"
    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled first, and Case Else undoes this, so only F2 and Escape are
        ' consumed.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Moving focus off the current input lets LostFocus bindings push their values
                    ' before saving.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

End Class

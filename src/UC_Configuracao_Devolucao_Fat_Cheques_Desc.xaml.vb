' Hosts the screen that edits a controller's settings and tracks unsaved edits. The constructor
' builds two account-plan lookups with the same filter, attaches them to the given controller, and
' makes the controller the DataContext. On first load the dirty checker starts and earlier
' settings are loaded. The dirty checker's state drives the save button. Saving persists and logs
' the settings, while leaving discards pending changes after confirmation and hides the control.
' F2 and Escape act as shortcuts for save and back.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Sync_Classes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports S9_Ambiente
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Classe_Dados.Util.Log

Public Class UC_Financeiro_Configuracao_Devolucao_Faturas_Cheques_Descontados

    ''' <summary>
    ''' Declared WithEvents so the DirtyChanged handler below is wired to this instance.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Private _Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
    ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            Return _Controlador_Configuracao
        End Get
    End Property

    Public Sub New(ByVal Controlador As Classe_Financeiro_Contas_Configuracoes_v2)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Dirty Checker
        _DChecker = New DirtyChecker
        ' Only controls inside Grid_Raiz are watched for changes.
        _DChecker.Container = Me.Grid_Raiz

        Dim FiltroPlanoContas As String = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Plano_Contas.Plano_Contas_Recebimento)

        ' Both lookups keep only entries with a code above zero whose Rec_Desp matches the receipt
        ' code read above.
        Controlador.Detalhe_Plano_Contas3_Recebimento_Parcelamento = New Detalhes_Sub_Tabela(Of View_Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, _
                                                                                             "Codigo", "Nome", "Ordem", 999999, Function(F) F.Codigo > 0 _
                                                                                                                              AndAlso F.Rec_Desp = FiltroPlanoContas, "", Nothing)

        Controlador.Detalhe_Plano_Contas3_Recebimento_Cheque = New Detalhes_Sub_Tabela(Of View_Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, _
                                                                                             "Codigo", "Nome", "Ordem", 999999, Function(F) F.Codigo > 0 _
                                                                                                                              AndAlso F.Rec_Desp = FiltroPlanoContas, "", Nothing)

        ' Adiciona o Controlador do Formulário ao novo Controle
        _Controlador_Configuracao = Controlador

        ' Assigned after the controller's lookup properties are filled.
        Me.DataContext = _Controlador_Configuracao
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' If the user declines to leave with unsaved changes, nothing is cancelled, logged or
        ' hidden.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        _Controlador_Configuracao.Cancela_Alteracoes()

        Log.Escrever([Enum].Modulo.Financeiro, [Enum].Telas.Configuracao_Devolucao_Faturas_Cheques_Dev, [Enum].Acao_BASICO.Sair)

        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    ''' <summary>
    ''' Loaded can fire more than once for the same control, so this flag limits startup to the
    ''' first time.
    ''' </summary>
    Dim _jaCarregado As Boolean
    Private Sub UC_Financeiro_Configuracao_Desconto_Faturas_Cheques_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        If _jaCarregado Then Exit Sub
        _jaCarregado = True

        _DChecker.Start()

        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()

    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save stays enabled only while there are unsaved edits.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Controlador_Configuracao.Salvar_Configuracoes(False)
        Log.Escrever([Enum].Modulo.Financeiro, [Enum].Telas.Configuracao_Devolucao_Faturas_Cheques_Dev, [Enum].Acao_INTERMEDIARIO.Alterar, _
                     "Alterou as configurações")

        ' Restarting after a save treats the saved values as the new unchanged state.
        _DChecker.Start()
    End Sub

    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Set up front and reset in Case Else, so only F2 and Escape are consumed.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Moving focus to the button first lets bindings that update on lost focus
                    ' push the current input before saving.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.Escape
                ' Escape takes the same confirmation path as the back button.
                B_Voltar_Click()

            Case Else
                e.Handled = False
        End Select

    End Sub

End Class

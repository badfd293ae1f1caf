' A WPF screen for editing the receivables configuration used to discount invoices and cheques,
' bound to the controller it is given. The constructor sets up two account-plan lookups on that
' controller and then makes the controller the DataContext. On first load, change tracking over
' Grid_Raiz starts and the earlier settings are loaded. Save is enabled only while there are
' changes; saving persists, logs and restarts tracking. Leaving asks before discarding unsaved
' edits, then cancels the controller's changes, logs and hides the screen.
Imports System.Windows
Imports System.Windows.Input
Imports S9_DirtyChecker
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class UC_Financeiro_Configuracao_Desconto_Faturas_Cheques

    Private WithEvents _DChecker As DirtyChecker

    Private _Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            Return _Controlador_Configuracao
        End Get
    End Property

    Public Sub New(ByVal Controlador As Classe_Financeiro_Contas_Configuracoes_v2)

        ' Essa chamada é exigida pelo designer.
        InitializeComponent()

        'Precisa setar os dados antes, para a tela ja ser carregada com o total

        'Detalhes Onde o Tipo de Relatório é
        Dim ReportType As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorio_Plano_Contas.ANALITICO)


        ' Both lookups use the same filter: only rows with Codigo above zero and Rec_Desp equal to
        ' ReportType, so a row with code 0 never appears in either list.
        Controlador.Detalhe_Plano_Contas3_Recebimento_Parcelamento = New Detalhes_Sub_Tabela(Of View_Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem", 999999, Function(F) F.Codigo > 0 AndAlso F.Rec_Desp = ReportType, "", Nothing)
        Controlador.Detalhe_Plano_Contas3_Recebimento_Cheque = New Detalhes_Sub_Tabela(Of View_Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem", 999999, Function(F) F.Codigo > 0 AndAlso F.Rec_Desp = ReportType, "", Nothing)


        _DChecker = New DirtyChecker
        ' The checker only watches Grid_Raiz; tracking starts when Start runs in the Loaded
        ' handler, not here.
        _DChecker.Container = Grid_Raiz


        'Configura um objeto Controlador_Painel com novos dados e passa para o DataContext do Painel
        'para que ele possa ser todo tomado por base para o tratamento dos dados na tela
        _Controlador_Configuracao = Controlador
        Me.DataContext = _Controlador_Configuracao
    End Sub

#Region "Métodos Gerais"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        'Se não estiver certo de sair, não faz nada
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then
            Exit Sub
        End If

        _Controlador_Configuracao.Cancela_Alteracoes()

        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.CONTAS_RECEBER, S9_Classe_Dados.Util.Log.Enum.Telas.Uc_Financeiro_Contas_Configurar_Desconto_Faturas_Cheques, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.FECHAR)

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    ''' <summary>
    ''' Loaded can fire again when the control is re-added to the visual tree; this flag keeps
    ''' tracking and loading to the first time only.
    ''' </summary>
    Private _ja_carregado As Boolean
    Private Sub UC_Financeiro_Configuracao_Desconto_Faturas_Cheques_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If _ja_carregado Then Exit Sub
        _ja_carregado = True

        _DChecker.Start()

        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' Ties Save directly to the checker's dirty state.
        B_Gravar.IsEnabled = e.Dirty

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Controlador_Configuracao.Salvar_Configuracoes(False)

        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.CONTAS_RECEBER, S9_Classe_Dados.Util.Log.Enum.Telas.Uc_Financeiro_Contas_Configurar_Desconto_Faturas_Cheques, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.EDITAR, "Alterou as configurações")

        ' Start is called again after saving, so tracking restarts from the saved state.
        _DChecker.Start()

    End Sub

    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys are marked handled up front; Case Else clears the flag so other keys still reach
        ' child controls.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                'Gravar
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                'Voltar
                B_Voltar_Click()
            Case Else : e.Handled = False
        End Select

    End Sub

#End Region

End Class

' Provides the settings panel of the receive-transfer screen and saves its values through the
' parent screen's controller. The dirty checker watches this control and enables the save button
' only while it reports changes. It is started again after each successful save. F2 saves only
' while that button is enabled, and Escape goes through the same handler as the back button.
' Leaving discards the controller's changes, reloads the configuration values, hides the panel and
' moves focus on within the parent.
Imports System.Drawing.Drawing2D
Imports S9_Utilitarios_Dados
Imports System.Windows.Threading
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Input

Partial Public Class UC_Transferencia_Filiais_Receber_Transferencia_Configuracoes

#Region "Declaração de variáveis"

    ''' <summary>
    ''' Watches the fields inside this control, since its Container is set to Me in the constructor,
    ''' and raises DirtyChanged, which drives B_Gravar.IsEnabled.
    ''' </summary>
    Private WithEvents _DChcker As New S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' Gives access to the controller and root panel used for saving, searching, cancelling and
    ''' showing dialogs.
    ''' </summary>
    Private _Tela_Pai As ReceberTransferenciaFiliaisTela

#End Region

#Region "Construtor"

    Public Sub New(Tela_Pai As ReceberTransferenciaFiliaisTela)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Tela_Pai = Tela_Pai

        '-----------------------------
        _DChcker.Container = Me

        ''(inicia DirtyChecker)
        _DChcker.Start()

    End Sub

#End Region

#Region "Métodos públicos"


#End Region

#Region "Métodos privados"


#End Region

#Region "Eventos de formulário"

    Private Sub Tela_Transferencia_Entre_Filiais_Configuracoes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and released in Case Else, so only F2 and Escape are
        ' consumed and other keys keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F2 'F2
                If B_Gravar.IsEnabled = True Then
                    ' Focus moves off the field being edited before the save runs.
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Defaults to the save button, so after an error focus returns there unless the failing
        ' field is recognised below.
        Dim Campo_Foco As System.Windows.Controls.Control = B_Gravar
        Dim Msg_Erro As String = String.Empty

        Try

            ' Throws Campo_Obrigatorio_Branco for a blank required field. The following steps run
            ' only when no exception is thrown.
            _Tela_Pai.Controlador.Controlador_Configuracao.Salvar_Configuracoes()

            _DChcker.Start()
            ' Msg_Erro stays empty on success, so the error dialog below is skipped. Closing this
            ' dialog leaves focus on B_Voltar.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contagem_Configuracoes, Tela_Em_Si_Contagem_Configuracoes, "Atenção", "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.", {"OK"}, , , "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, , B_Voltar)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Msg_Erro = ex.Message
            e.Ocorreu_Erro = True

            ' Only "Operação de Entrada" maps to a field. Any other field name keeps focus on
            ' B_Gravar and shows no inline error.
            Select Case ex.Nome_Campo
                Case "Operação de Entrada"
                    Campo_Foco = Operacao_Entrada_Busca
                    Operacao_Entrada_Busca.Mensagem_Erro = ex.Message
            End Select

        Catch ex As Exception
            ' Any other failure flags the save as failed and its message is shown in the dialog.
            Msg_Erro = ex.Message
            e.Ocorreu_Erro = True
        End Try

        ' The message dialog appears whenever saving failed with a message.
        If Msg_Erro <> String.Empty Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Contagem_Configuracoes, "Atenção", Msg_Erro, , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, , Campo_Foco)
        End If

    End Sub

    Private Sub Operacao_Entrada_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Operacao_Entrada_Busca.Clicou_Lupa
        ' Passes the field's current text and the field itself to the search, inside a 200 by 70
        ' margin.
        _Tela_Pai.Controlador.Controlador_Configuracao.Detalhe_Operacao_Entrada.Selecionar(_Tela_Pai.Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Contagem_Configuracoes, "Operações de Entrada - Busca", B_Gravar, , Operacao_Entrada_Busca.Text, , , , , , , New Thickness(200, 70, 200, 70), Operacao_Entrada_Busca)
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' A False answer means the user chose to stay, so nothing is discarded.
        If _DChcker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then Exit Sub

        ' The controller's pending changes are dropped first, then its values are reloaded, so the
        ' parent shows the stored configuration.
        _Tela_Pai.Controlador.Controlador_Configuracao.Cancela_Alteracoes()
        _Tela_Pai.Controlador.Carrega_Valor_Configuracao()
        ' Hides the panel over 200 ms, then moves focus to the next element of the parent.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 200, , , Sub() _Tela_Pai.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.[Next])))

    End Sub

#End Region

#Region "Metodos do DirtyChecker"

    '(marca o Botao_Gravar como enabled se houver alterações)
    '(chamado automaticamente pois a chamada esta amarrada atraves do evento DirtyChanged.)
    Private Sub _DChcker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChcker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

End Class

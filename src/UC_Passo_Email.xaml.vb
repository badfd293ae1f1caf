' A WPF control for the e-mail step of the billing maintenance screen. It reads all its data
' through the parent screen: the step controller comes from the parent's controller, and the
' client comes from the parent's selected accounts. On first load it clears the step data and then
' loads the client's e-mail. From there the user can confirm the step without sending, which loads
' the account data, writes a log entry and returns. The user can also confirm with e-mail, which
' validates, opens the layout screen and sends only when that screen saves. Postpone, skip and
' suspend open their own screens. Every successful path ends in Voltar_Apos_Sucesso.
Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Email
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls

Public Class UC_Passo_Email

    ''' <summary>
    ''' A single spinner instance is kept for the control's lifetime, so every show and hide acts on
    ''' the same element.
    ''' </summary>
    Dim _Espera_Circular As New Espera_Circular
    ''' <summary>
    ''' The parent screen supplies the controller, the selected accounts, the root container for
    ''' dialogs and the B_Avancar button that gets focus on return. It must be set before any member
    ''' here is used.
    ''' </summary>
    Dim WithEvents _Tela_Pai As Tela_Cobranca_Manutencao

#Region "TELA __________________________________________________________________________________________________________"

    ''' <summary>
    ''' This is read through the parent on every access rather than cached, so it always follows the
    ''' parent controller's current Detalhe_Passo_Enviar_Email.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Cobranca_Manutencao_Passo_Email
        Get
            Return _Tela_Pai.Controlador.Detalhe_Passo_Enviar_Email
        End Get
    End Property

    ''' <summary>
    ''' The parent is required because Controlador and every handler dereference _Tela_Pai. A
    ''' control built without one would fail on first use.
    ''' </summary>
    Sub New(ByVal Tela_Cobranca As Tela_Cobranca_Manutencao)

        InitializeComponent()

        _Tela_Pai = Tela_Cobranca

    End Sub

    Private Sub Insere_Espera_Circular()

        ' This shows the shared spinner over this control's area while Confirmar awaits the
        ' account data.
        Exibir_Tela(_Espera_Circular, _
                    Tela_Raiz, _
                    Tela_Em_Si)

    End Sub

    Private Sub Oculta_Espera_Circular(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)

        ' The optional callback is forwarded to Ocultar_Tela. Confirmar passes none on either its
        ' success or its error path.
        Ocultar_Tela(_Espera_Circular, _
                     300, _
                     CallBack:=Callback)

    End Sub

    Private Sub Carregar_Email_Cli_For()

        ' With no selected account there is no client to read from, so the step starts with no
        ' e-mail preloaded.
        If Not _Tela_Pai.Contas_Selecionadas.Any Then

            Exit Sub

        End If

        ' Only the first selected account is used. Any other selected accounts do not affect which
        ' client's e-mail is loaded.
        Dim OrdemCliFor As Integer = _Tela_Pai.Contas_Selecionadas.FirstOrDefault().Ordem_Cli_For

        Controlador.Carregar_Email_Cli_For(OrdemCliFor)

    End Sub

    ''' <summary>
    ''' This is the shared return path for confirm, postpone, skip and suspend. The parent's account
    ''' search is refreshed first, then this control is hidden. B_Avancar is focused only in the
    ''' hide callback, after the control is gone.
    ''' </summary>
    Private Sub Voltar_Apos_Sucesso()

        _Tela_Pai.Controlador.Pesquisar_Contas_Em_Cobranca()

        Ocultar_Tela(Me, _
                     CallBack:=Sub()
                                   _Tela_Pai.B_Avancar.Focus()
                               End Sub)

    End Sub

    ''' <summary>
    ''' Returns focus to the postpone button when its screen closes without success.
    ''' </summary>
    Private Sub Fechou_Tela_Prorrogar_Passo()

        B_Prorrogar_Passo_Email.Focus()

    End Sub

    Private Sub Enviar_Email(Callback As Func(Of Task))

        ' Without send permission a dialog is shown and the method returns. The layout screen
        ' never opens, so the callback is never run and nothing is sent or logged.
        If Not _Tela_Pai.Controlador.Controlador_Permissoes_Email.PERMITE_ENVIAR_EMAIL Then

            'MENSAGEM DE USUÁRIO NÃO TEM PERMISSÃO DE ENVIAR E-MAIL
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar e-mail.", _
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, _
                           Botao_Fechar:=B_Enviar_Email_Confirmar_Passo_Email)

            Exit Sub

        End If

        ' A fresh layout screen is built on every attempt, so its handlers never pile up across
        ' attempts.
        Dim Tela_Layout_Email As New Tela_Configuracao_Layout_Email With {.Margin = New Thickness(60)}

        Tela_Layout_Email.Controlador.Acha1(Controlador.Ordem_Layout_Email)
        ' The layout screen gets the parent's permission controller, so it applies the same e-mail
        ' permissions as this step.
        Tela_Layout_Email.Controlador.Permissoes = _Tela_Pai.Controlador.Controlador_Permissoes_Email

        ' This opens the cobrança layout currently selected in the step (Ordem_Layout_Email) for
        ' editing before it is shown.
        Tela_Layout_Email.Editar_Layout(Tipo_Tela_Email.Envio_Cobranca, Controlador.Ordem_Layout_Email)

        Tela_Layout_Email.Exibir_Sem_Tela_Busca(_Tela_Pai.Tela_Raiz, _
                                                Tela_Em_Si, _
                                                False, _
                                                True, _
                                                False, _
                                                True)

        ' Saving the layout is the only trigger for the send. The Task returned by the callback is
        ' not awaited, so this handler returns at once.
        AddHandler Tela_Layout_Email.Gravar_Layout, _
        Sub()

            Callback()

        End Sub

        ' Closing the layout screen shows the cancelled message, and focus goes back to the send
        ' button once the dialog closes.
        AddHandler Tela_Layout_Email.Fechou_Tela, _
        Sub()

            'MENSAGEM DE ENVIO CANCELADO
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           "Envio de e-mail cancelado.", _
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, _
                           Botao_Fechar:=B_Enviar_Email_Confirmar_Passo_Email)

        End Sub

    End Sub

    Private Sub Gravar_Log()

        ' One log entry is written per selected account, so a step confirmed for three accounts
        ' writes three entries.
        For Each cti As View_Financeiro_Cobranca_Passos In _Tela_Pai.Contas_Selecionadas

            ' The value uses the "###,###,##0.00" pattern with current-culture separators. For
            ' example, 1234.5 becomes "1,234.50" under en-US and "1.234,50" under pt-BR.
            Dim sDadosLog As String = "Conta Descrição: " & _
                cti.Descricao & _
                ". Vencimento: " & _
                cti.Data_Vencimento & _
                ". Valor: " & _
                Format(cti.Valor_Base, "###,###,##0.00") & _
                ". Concluído o passo " & _
                cti.Passo_Passos_Cobranca & _
                " - " & _
                _Tela_Pai.Controlador.Nome_Tipo_Passo

            ' The entry is logged with the INALTERADO action for the e-mail step screen.
            Log.Log.Escrever(Log.Enum.Modulo.Cobranca, _
                             Log.Enum.Telas.Cobranca_Manutencao_Passo_Enviar_E_Mail, _
                             Log.Enum.Acao_INTERMEDIARIO.INALTERADO, _
                             sDadosLog)

        Next

    End Sub

    ''' <summary>
    ''' This is an Async Sub, so callers cannot await it. All failures are caught here and shown as
    ''' dialogs. If Carregar_Dados_Conta throws, no log is written and the control stays open.
    ''' </summary>
    Private Async Sub Confirmar()

        Insere_Espera_Circular()

        Try

            'Carrega muitos dados no formulário do envio
            Await Controlador.Carregar_Dados_Conta()

            'Gravar LOg
            Gravar_Log()

            ' The return runs before the spinner is hidden. The refresh and the hide animation
            ' start while the spinner is still visible.
            Voltar_Apos_Sucesso()

            Oculta_Espera_Circular()

        Catch vce As ValidacaoException

            ' The spinner is hidden before the message is shown.
            Oculta_Espera_Circular()

            ' On a validation error the control stays open, and closing the dialog puts focus on
            ' the back button.
            Dialogo.Exibir(Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           vce.Message, _
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, _
                           Botao_Fechar:=B_Voltar_Passo_Email)

        Catch ex As Exception

            ' The spinner is hidden before the message is shown.
            Oculta_Espera_Circular()

            ' Any other exception is reported the same way, using its message text.
            Dialogo.Exibir(Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           ex.Message, _
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, _
                           Botao_Fechar:=B_Voltar_Passo_Email)

        End Try

    End Sub

    ''' <summary>
    ''' This runs validation synchronously before anything opens. A missing field is turned into an
    ''' inline error on the matching control plus a dialog that focuses that control when closed.
    ''' </summary>
    Private Sub Confirmar_Com_Email()

        Try

            'reset caso tenha dito que não iria enviar uma vez, mas agora iria enviar
            Controlador.Confimou_Sem_Enviar = False

            ' If this throws, the layout screen is never opened, so no send and no log happen.
            Controlador.Validar_Dados()

            ' The e-mail is sent and the step recorded only when the layout screen raises
            ' Gravar_Layout. If that screen closes without saving, the "cancelled" message is shown
            ' and nothing is recorded.
            Enviar_Email(Async Function()

                             ' The send button's handler is run with no sender or event args.
                             Btn_Enviar_Email_Click(Nothing, Nothing)

                         End Function)


        Catch ex_c As Campo_Obrigatorio_Branco

            Dim sMensagem As String = ex_c.Message
            ' Descricao_Historico is the default focus target. A field name matching no case below
            ' still gets the dialog, but no control shows an inline error.
            Dim cObjetoFoco As FrameworkElement = Descricao_Historico

            ' The match is on the exact field-name strings raised by Validar_Dados, including
            ' accents and casing.
            Select Case ex_c.Nome_Campo
                Case "Histórico"
                    cObjetoFoco = Descricao_Historico
                    Descricao_Historico.Mensagem_Erro = ex_c.Message
                Case "E-mail"
                    cObjetoFoco = Email
                    Email.Mensagem_Erro = ex_c.Message
                Case "Layout de E-mail"
                    cObjetoFoco = Combo_Config_Layout
                    Combo_Config_Layout.Mensagem_Erro = ex_c.Message
                Case "Servidor"
                    cObjetoFoco = Combo_Config_Email
                    Combo_Config_Email.Mensagem_Erro = ex_c.Message
            End Select

            ' The dialog's close button is the control that failed, so the user lands on the field
            ' to fix.
            Dialogo.Exibir(Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           sMensagem, _
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, _
                           Botao_Fechar:=cObjetoFoco)

        Catch ex As Exception

            ' For any other failure focus goes to the back button, as in Confirmar.
            Dialogo.Exibir(Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           ex.Message, _
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, _
                           Botao_Fechar:=B_Voltar_Passo_Email)

        End Try

    End Sub

#End Region

#Region "FUNÇÕES _______________________________________________________________________________________________________"

#End Region

#Region "EVENTOS DE CONTROLE ___________________________________________________________________________________________"

    ''' <summary>
    ''' Returns focus to the skip button when its screen closes without success.
    ''' </summary>
    Private Sub Fechou_Tela_Pular_Passo()

        B_Pular_Passo_Email.Focus()

    End Sub

    ''' <summary>
    ''' Returns focus to the suspend button when the parent's suspend dialog closes without success.
    ''' </summary>
    Private Sub Fechou_Tela_Suspender_Cobranca()

        B_Suspender_Cobranca_Email.Focus()

    End Sub

#End Region

#Region "EVENTOS DOS CONTROLES ________________________________________________________________________________________"

    Private Sub B_Prorrogar_Passo_Email_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Prorrogar_Passo_Email.Click

        ' A new postpone screen is built per click. On success it takes the shared return path,
        ' which refreshes the parent list and leaves the step.
        Dim pfp As New UC_Passo_Prorrogar_Passo

        AddHandler pfp.Sucesso, AddressOf Voltar_Apos_Sucesso
        AddHandler pfp.Fechou_Tela, AddressOf Fechou_Tela_Prorrogar_Passo

        ' The postpone screen is shown on the parent's root container.
        Exibir_Tela(pfp, _Tela_Pai.Tela_Raiz, Tela_Em_Si)

    End Sub

    Private Sub B_Pular_Passo_Email_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Pular_Passo_Email.Click

        Dim pej As New UC_Passo_Pular_Passo

        AddHandler pej.Sucesso, AddressOf Voltar_Apos_Sucesso
        AddHandler pej.Fechou_Tela, AddressOf Fechou_Tela_Pular_Passo

        ' The skip screen is shown on this control's own Tela_Raiz, unlike the postpone screen,
        ' which uses the parent's.
        Exibir_Tela(pej, Tela_Raiz, Tela_Em_Si)

    End Sub

    Private Sub B_Suspender_Cobranca_Email_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Suspender_Cobranca_Email.Click

        ' Suspension is handled by the parent, which receives the success and close callbacks from
        ' this control.
        _Tela_Pai.Insere_Dialogo_Suspender_Cobranca(Tela_Em_Si, _
                                                    AddressOf Voltar_Apos_Sucesso, _
                                                    AddressOf Fechou_Tela_Suspender_Cobranca)

    End Sub

    Private Sub B_Selecionar_Emails_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Selecionar_Emails.Click

        ' First() needs at least one selected account; with none it throws
        ' InvalidOperationException.
        Dim nome As String = _Tela_Pai.Contas_Selecionadas.First().Nome_Cliente
        Dim ordem_cliente As String = _Tela_Pai.Contas_Selecionadas.First().Ordem_Cli_For

        ' The contact list must be loaded before the picker is built, because the picker receives
        ' Controlador.Lista_Contatos_Cli_For.
        Controlador.Carregar_Contatos_Cli_For(ordem_cliente)

        Dim CemvcContatos As New UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato(_Tela_Pai.Tela_Raiz, _
                                                                                             Tela_Em_Si, _
                                                                                             Controlador.Lista_Contatos_Cli_For, _
                                                                                             nome, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro)

        Exibir_Tela(CemvcContatos, _
                    _Tela_Pai.Tela_Raiz, _
                    Tela_Em_Si, _
                    CallBack:=Sub() CemvcContatos.B_Confirmar.Focus())

        AddHandler CemvcContatos.Adicionou, _
        Sub(Contatos As ObservableCollection(Of Cli_For_Contatos))

            ' A ";" separator is added only when an address is already present and at least one
            ' contact came back. For example, "a@x" plus [b@y, c@z] gives "a@x;b@y;c@z", while an
            ' empty field gives "b@y;c@z".
            If Not String.IsNullOrEmpty(Controlador.Email_Cliente) AndAlso Contatos IsNot Nothing AndAlso Contatos.Any Then

                Controlador.Email_Cliente &= ";"

            End If

            ' An empty contact list joins to an empty string, which leaves Email_Cliente
            ' unchanged.
            Controlador.Email_Cliente &= String.Join(";", Contatos.Select(Function(F) F.Email))

            B_Enviar_Email_Confirmar_Passo_Email.Focus()

        End Sub

        AddHandler CemvcContatos.Fechou, _
        Sub()

            B_Selecionar_Emails.Focus()

        End Sub

    End Sub

    Private Sub B_Adicionar_Layout_Email_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Layout_Email.Click

        Dim tcle As New Tela_Configuracao_Layout_Email

        ' An Ordem_Layout_Email of 0 means no layout is selected, so a new layout is created.
        ' Otherwise the selected layout is opened for editing.
        If Controlador.Ordem_Layout_Email = 0 Then

            tcle.Exibir_Sem_Tela_Busca(_Tela_Pai.Tela_Raiz, _
                                       Tela_Em_Si, _
                                       True, _
                                       False, _
                                       True, _
                                       True)

            tcle.Editar_Layout(Tipo_Tela_Email.Envio_Cobranca)

            ' Only when creating a new layout does going back also show the cancelled message. In
            ' both cases focus returns to the layout combo.
            AddHandler tcle.B_Voltar.Click, _
            Sub()

                'CÂMBIO DE FOCO
                Combo_Config_Layout.Focus()

                'MENSAGEM DE ENVIO CANCELADO
                Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _
                               Tela_Em_Si, _
                               "Atenção", _
                               "Envio de e-mail cancelado.", _
                               Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, _
                               Botao_Fechar:=B_Enviar_Email_Confirmar_Passo_Email)

            End Sub

            AddHandler tcle.Gravar_Layout, _
            Sub()

                Combo_Config_Layout.Focus()

            End Sub

        Else

            ' When editing, the screen is shown with the first flag False, which differs from the
            ' create branch.
            tcle.Exibir_Sem_Tela_Busca(_Tela_Pai.Tela_Raiz, _
                                       Tela_Em_Si, _
                                       False, _
                                       False, _
                                       True, _
                                       True)

            tcle.Editar_Layout(Tipo_Tela_Email.Envio_Cobranca, Controlador.Ordem_Layout_Email)

            AddHandler tcle.B_Voltar.Click, _
            Sub()

                Combo_Config_Layout.Focus()

            End Sub

            AddHandler tcle.Gravar_Layout, _
            Sub()

                Combo_Config_Layout.Focus()

            End Sub

        End If

        ' Whichever way the layout screen closes, focus returns to Combo_Config_Layout.
        AddHandler tcle.Fechou_Tela, _
        Sub()

            Combo_Config_Layout.Focus()

        End Sub

    End Sub

    Private Sub B_Adicionar_Servidor_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Servidor.Click

        Dim tce As New Tela_Configuracoes_Email

        ' Nova_Linha is called in both branches, before the screen is shown and before any Editar
        ' call.
        tce.Controlador.Nova_Linha()

        ' An Ordem_Configuracao_Email of 0 means no server is selected, so a new one is added.
        ' Otherwise the selected server is loaded with Editar.
        If Controlador.Ordem_Configuracao_Email = 0 Then

            tce.Exibir_Sem_Tela_Busca(_Tela_Pai.Tela_Raiz, _
                                      Tela_Em_Si, True, False, True, True)

            AddHandler tce.B_Voltar.Click, _
            Sub()

                Combo_Config_Email.Focus()

            End Sub

            AddHandler tce.Gravar_Servidor, _
            Sub()

                Combo_Config_Email.Focus()

            End Sub

        Else

            tce.Exibir_Sem_Tela_Busca(_Tela_Pai.Tela_Raiz, _
                                      Tela_Em_Si, False, False, True, True)

            tce.Editar(Controlador.Ordem_Configuracao_Email)

            AddHandler tce.B_Voltar.Click, _
            Sub()

                Combo_Config_Email.Focus()

            End Sub

            AddHandler tce.Gravar_Servidor, _
            Sub()

                Combo_Config_Email.Focus()

            End Sub

        End If

        ' Whichever way the server screen closes, focus returns to Combo_Config_Email.
        AddHandler tce.Fechou_Tela, _
        Sub()

            Combo_Config_Email.Focus()

        End Sub

    End Sub

    Private Sub B_Adicionar_Historico_Click() Handles B_Adicionar_Historico.Click

        ' This button and B_Confirmar_Sem_Envio both run Confirmar. The F2 and F3 keys reach these
        ' same handlers.
        Confirmar()

    End Sub

    Private Sub B_Adicionar_Historico_Email_Click() Handles B_Adicionar_Historico_Email.Click

        ' This button and B_Enviar_Email_Confirmar_Passo_Email both run the validate-then-send
        ' path.
        Confirmar_Com_Email()

    End Sub

    Private Sub B_Confirmar_Sem_Envio_Click() Handles B_Confirmar_Sem_Envio.Click

        Confirmar()

    End Sub

    Private Sub B_Enviar_Email_Confirmar_Passo_Email_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Enviar_Email_Confirmar_Passo_Email.Click

        Confirmar_Com_Email()

    End Sub

    Private Sub B_Voltar_Passo_Email_Click() Handles B_Voltar_Passo_Email.Click

        ' Going back does not refresh the parent's account search, unlike Voltar_Apos_Sucesso.
        Ocultar_Tela(Me, _
                     CallBack:=Sub()
                                   _Tela_Pai.B_Avancar.Focus()
                               End Sub)

    End Sub

#End Region

#Region "EVENTOS DA TELA ______________________________________________________________________________________________"

    Private Sub UC_Passo_Email_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and released in Case Else, so only F2, F3 and Escape
        ' are kept from bubbling further.
        e.Handled = True

        Select Case e.Key
            Case Key.F2

                ' Each key acts only if its button is enabled, so the keyboard respects the same
                ' enabled state as the mouse.
                If B_Adicionar_Historico.IsEnabled Then

                    B_Adicionar_Historico_Click()

                End If

            Case Key.F3

                If B_Confirmar_Sem_Envio.IsEnabled Then

                    B_Confirmar_Sem_Envio_Click()

                End If

            Case Key.Escape

                If B_Voltar_Passo_Email.IsEnabled Then

                    B_Voltar_Passo_Email_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub UC_Passo_Email_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again each time the control re-enters the visual tree. The Static flag
        ' limits the focus move and data reset to the first load.
        Static _focusInitialized As Boolean = False
        If _focusInitialized Then Return
        _focusInitialized = True

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        ' The data is cleared before the e-mail is loaded. The reverse order would wipe the e-mail
        ' that was just loaded.
        Controlador.Limpar_Dados()

        Carregar_Email_Cli_For()

    End Sub

#End Region

End Class

' Lets the user e-mail a fiscal document (NF-e or NFC-e), picking contacts, an e-mail layout and a
' sending server. The constructor wraps the given NF-e controller in an e-mail controller and
' binds the screen to it, so XAML bindings and code-behind share one state. F2 or the send button
' runs the send path: the send is tried, and when it fails for a reason other than those it treats
' as OK, a master password may be asked for before one more try. The add-layout and add-server
' buttons open child screens that either create a new entry or edit the selected one, depending on
' whether an order is set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class UC_Movimento_Enviar_Email_NFe

    Dim _Permissoes_Email As S9_Classes.Classe_Movimento_NFe_Permissoes_Email
    ''' <summary>
    ''' Built once in the constructor and exposed read-only, so the same instance serves as
    ''' DataContext and as the target of every handler below.
    ''' </summary>
    Private _Controlador As S9_Classes.Classe_Movimento_Envio_Email_NFe
    Public ReadOnly Property Controlador As S9_Classes.Classe_Movimento_Envio_Email_NFe
        Get
            Return _Controlador
        End Get
    End Property

    Public Property Cancelado As Boolean = False

    Private _Container_Raiz As Grid
    Private _Container_Desabilitar As Grid
    Private _Identificacao As S9_Ambiente.Enumerador.Movimento.Identificacao_Documento
    Private _Mensagem_Erro As String = ""

#Region "Propriedade"

    Private WithEvents _Tela_Layout_Email As Tela_Configuracao_Layout_Email

    ''' <summary>
    ''' True only when the identification passed to the constructor is FISCAL_NFCE; every other
    ''' identification counts as NF-e.
    ''' </summary>
    Public ReadOnly Property NFCe As Boolean
        Get
            Return _Identificacao = S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.FISCAL_NFCE
        End Get
    End Property

#End Region

#Region "Construtor"

    Sub New(Container_Raiz As Grid, _
            Container_Desabilitar As Grid, _
            Controlador As S9_Classes.Classe_Movimento_NFe, _
            Identificacao As S9_Ambiente.Enumerador.Movimento.Identificacao_Documento)

        InitializeComponent()

        Me._Container_Raiz = Container_Raiz
        Me._Container_Desabilitar = Container_Desabilitar
        Me._Identificacao = Identificacao

        ' The send controller keeps both the NF-e controller and the identification, which is
        ' later reached back through Controlador_NFe for the selected client and for status
        ' messages.
        _Controlador = New S9_Classes.Classe_Movimento_Envio_Email_NFe(Controlador, Identificacao)

        ' Setting the DataContext after the controller exists means the bindings resolve against a
        ' ready object on first layout.
        Me.DataContext = _Controlador

    End Sub

#End Region


#Region "Botões"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Hides this screen with an animation, and on completion moves focus forward inside the
        ' root container so the keyboard is not left on a removed element.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Container_Raiz.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)

    End Sub

#End Region

#Region "KeyDown"

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front, and only the Case Else branch releases it, so F2 and
        ' Escape never reach parent handlers, even when their button is disabled.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Enviar.IsEnabled = True Then
                    ' Focusing the button first mirrors a mouse click, so any field that writes
                    ' its value on losing focus does so before the send starts.
                    B_Enviar.Focus()
                    B_Enviar_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled = True Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region

#Region "Contatos"

    Private Sub Button_Abre_Contatos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Abre_Contatos.Click

        ' The dialog gets the controller's contact list and the selected document's client name,
        ' and opens over this screen inside the same root container.
        Dim ContactsDialog As New UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato(_Container_Raiz, Tela_Em_Si, Controlador.Lista_Contatos_Cli_For, Controlador.Controlador_NFe.Item_Selecionado.Cli_For_Nome, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Com_Borda_Canto_Arredondado)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(ContactsDialog, _Container_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() ContactsDialog.B_Confirmar.Focus(), Nothing, True, Nothing)

        ' Tratamento ao sair da tela..
        AddHandler ContactsDialog.Adicionou, Sub(Contatos As System.Collections.ObjectModel.ObservableCollection(Of S9_Classe_Dados.Cli_For_Contatos))
                                                 ' Contacts chosen in the dialog are added through
                                                 ' the controller, and focus then moves to the send
                                                 ' button, the likely next step.
                                                 Controlador.Adiciona_Itens(Contatos)
                                                 B_Enviar.Focus()
                                             End Sub
        ' Closing without adding only returns focus to the contacts button.
        AddHandler ContactsDialog.Fechou, Sub() Button_Abre_Contatos.Focus()


    End Sub

#End Region

#Region "Enviar Sync"

    Private Sub B_Enviar_Click() Handles B_Enviar.Click

        Iniciar_Envio_Email()

    End Sub

#End Region

#Region "Enviar Email"

    ''' <summary>
    ''' A layout saved in the linked layout screen goes straight to the send preparation as a
    ''' top-level call; a Nothing layout there ends as a cancelled send.
    ''' </summary>
    Private Sub Tela_Edicao_Layout_Gravou_Layout(ByVal Layout As S9_Classe_Dados.Configuracoes_Email_Layout, ByVal Tela_Filha As Boolean) Handles _Tela_Layout_Email.Gravar_Layout

        Preparar_Envio_EmailSync(Layout, Tela_Filha)
    End Sub

#End Region

#Region "Layout"

    Private Sub B_Adicionar_Layout_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Layout_Email.Click

        Dim LayoutScreen As New Tela_Configuracao_Layout_Email

        ' An order of 0 means no layout is selected, so the screen opens in its new-entry mode and
        ' its save handler selects the new layout; otherwise the selected layout is opened for
        ' editing and saving only refocuses the list.
        If Controlador.Ordem_Configuracao_Email_Layout = 0 Then
            LayoutScreen.Exibir_Sem_Tela_Busca(_Container_Raiz, Tela_Em_Si, True, False, True, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Com_Borda_Canto_Arredondado)
            LayoutScreen.Editar_Layout(S9_Ambiente.Enumerador.Tipo_Tela_Email.EMAIL, 0)

            AddHandler LayoutScreen.B_Voltar.Click, Sub() LayoutScreen.Efetuar_Voltar()
            AddHandler LayoutScreen.Gravar_Layout, AddressOf _Tela_Layout_Email_Gravar_Layout_Adiciona

        Else
            LayoutScreen.Exibir_Sem_Tela_Busca(_Container_Raiz, Tela_Em_Si, False, False, True, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Com_Borda_Canto_Arredondado)
            LayoutScreen.Editar_Layout(S9_Ambiente.Enumerador.Tipo_Tela_Email.EMAIL, Controlador.Ordem_Configuracao_Email_Layout)

            AddHandler LayoutScreen.B_Voltar.Click, Sub() LayoutScreen.Efetuar_Voltar()
            AddHandler LayoutScreen.Gravar_Layout, AddressOf _Tela_Layout_Email_Gravar_Layout_Editar
        End If

        ' Whatever way the layout screen closes, focus returns to the layout list.
        AddHandler LayoutScreen.Fechou_Tela, Sub() Combo_Config_Layout.Focus()

    End Sub

#End Region

#Region "Servidor"

    Private Sub B_Adicionar_Servidor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Servidor.Click

        Dim ServerScreen As New Tela_Configuracoes_Email
        ' A new row is always created first; when a server is selected, Editar then loads that
        ' server over it.
        ServerScreen.Controlador.Nova_Linha()

        ' Same choice as for layouts: order 0 opens the screen to add a server, any other value
        ' edits the selected one.
        If Controlador.Ordem_Configuracao_Email = 0 Then
            ServerScreen.Exibir_Sem_Tela_Busca(_Container_Raiz, Tela_Em_Si, True, False, True, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Com_Borda_Canto_Arredondado)

            AddHandler ServerScreen.B_Voltar.Click, Sub() ServerScreen.Efetuar_Voltar()
            AddHandler ServerScreen.Gravar_Servidor, AddressOf _Tela_Config_Servidor_Adiciona_Gravou

        Else
            ServerScreen.Exibir_Sem_Tela_Busca(_Container_Raiz, Tela_Em_Si, False, False, True, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Com_Borda_Canto_Arredondado)

            ServerScreen.Editar(Controlador.Ordem_Configuracao_Email, True, 0, True)

            AddHandler ServerScreen.B_Voltar.Click, Sub() ServerScreen.Efetuar_Voltar()
            AddHandler ServerScreen.Gravar_Servidor, AddressOf _Tela_Config_Servidor_Gravar_Edita
        End If

        AddHandler ServerScreen.Fechou_Tela, Sub() Combo_Config_Email.Focus()

    End Sub

    ''' <summary>A layout or server written in the screen opened from here becomes the chosen one (a new one) and the focus goes back to its list.</summary>
    Private Sub _Tela_Layout_Email_Gravar_Layout_Adiciona(Layout As S9_Classe_Dados.Configuracoes_Email_Layout, Tela_Filha As Boolean)
        ' Selecting by the saved layout's Ordem makes the new entry the active one, e.g. a layout
        ' saved with Ordem 5 sets the order from 0 to 5.
        Controlador.Ordem_Configuracao_Email_Layout = Layout.Ordem
        Combo_Config_Layout.Focus()
    End Sub

    Private Sub _Tela_Layout_Email_Gravar_Layout_Editar(Layout As S9_Classe_Dados.Configuracoes_Email_Layout, Tela_Filha As Boolean)
        Combo_Config_Layout.Focus()
    End Sub

    Private Sub _Tela_Config_Servidor_Adiciona_Gravou(Servidor As S9_Classe_Dados.Configuracoes_Email)
        ' Same as for layouts: the new server's Ordem becomes the selected server order.
        Controlador.Ordem_Configuracao_Email = Servidor.Ordem
        Combo_Config_Email.Focus()
    End Sub

    Private Sub _Tela_Config_Servidor_Gravar_Edita(Servidor As S9_Classe_Dados.Configuracoes_Email)
        Combo_Config_Email.Focus()
    End Sub

#End Region

#Region "Load"

    Private Sub UC_Movimento_Enviar_Email_Varios_Contatos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across calls, so this block runs only on the first
        ' Loaded, even if WPF raises Loaded again when the control is re-added to the tree.
        Static _loadedOnce As Boolean
        If _loadedOnce = False Then
            _loadedOnce = True

            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

            ' While the fiscal flow is running, the buttons that add layouts, servers and contacts
            ' are hidden, so only the existing setup can be used.
            If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal = True Then
                B_Adicionar_Layout_Email.Visibility = Windows.Visibility.Collapsed
                B_Adicionar_Servidor.Visibility = Windows.Visibility.Collapsed
                Button_Abre_Contatos.Visibility = Windows.Visibility.Collapsed
            End If

        End If

    End Sub

#End Region

#Region "Envio Email Async..."

    Private Async Sub Preparar_Envio_EmailSync(ByVal Layout As S9_Classe_Dados.Configuracoes_Email_Layout, ByVal Tela_Filha As Boolean)
        ' The flag is set only when no layout arrives, so a layout that is present never shows the
        ' cancel notice.
        Dim _FinalizarDialogo_Permissoes As Boolean = False
        If Layout IsNot Nothing Then

            Await Preparar_Envio_Email(Layout, Tela_Filha)

        Else
            _FinalizarDialogo_Permissoes = True

        End If

        If _FinalizarDialogo_Permissoes = True Then

            Dim _Msg As String = "Envio de e-mail cancelado."
            S9_Funcoes.Dialogo.Exibir(_Container_Raiz, Tela_Em_Si, "Atenção", _Msg,,,,,,,B_Enviar,,, TextAlignment.Center)
            ' The same text is stored on the NF-e controller, so the caller can read why no e-mail
            ' went out.
            Controlador.Controlador_NFe.Mensagem = _Msg

        End If

    End Sub

    Private Async Function Preparar_Envio_Email(ByVal Layout As S9_Classe_Dados.Configuracoes_Email_Layout, ByVal Tela_Filha As Boolean) As Task

    End Function


    Private Async Sub Iniciar_Envio_Email()

        Await Enviar_Email()

        ' After the send attempt, preparation runs only when the controller holds a layout.
        If Controlador.Configuracao_Email_Layout IsNot Nothing Then
            Await Preparar_Envio_Email(Controlador.Configuracao_Email_Layout, False)
        End If

    End Sub

    Private Async Function Enviar_Email() As Task

        ' Both values are handed to every send call; the password starts empty and is filled only
        ' through the master-password dialog below.
        Dim _Solicita_Senha As Boolean = True
        Dim _Senha_Permissao As String = ""

        ' Processar Geração do e-mail
        Dim _Retorno As S9_Classes.Classe_Movimento_NFe_Email.Enum_Erro = Await Controlador.Controlador_NFe_Email.Enviar_SyncEmail(True, _Solicita_Senha, _Senha_Permissao)

        Select Case _Retorno
            Case S9_Classes.Classe_Movimento_NFe_Email.Enum_Erro.OK

            ' These results are accepted here like OK: nothing is asked of the user.
            Case S9_Classes.Classe_Movimento_NFe_Email.Enum_Erro.REENVIAR, S9_Classes.Classe_Movimento_NFe_Email.Enum_Erro.NOVO, S9_Classes.Classe_Movimento_NFe_Email.Enum_Erro.EDITAR

            Case Else
                ' Permissions are read fresh on each failed send, not kept from earlier attempts.
                _Permissoes_Email = New S9_Classes.Classe_Movimento_NFe_Permissoes_Email
                If _Permissoes_Email.PERMITE_ALTERAR_EMAIL = False Then

                    ' Solicitar Permissão do Usuário
                    Dim _Possui_Permissao As Boolean = False
                    Dim _Msg_Erro As String = ""
                    ' The fourth argument tells the dialog whether a password is already held; the
                    ' dialog reports through _Possui_Permissao and fills _Msg_Erro when access is
                    ' refused.
                    S9_Funcoes.Dialogo.Dialogo_Simples.Modulo_Solicitar_Senha_Master(True, _Msg_Erro, _Senha_Permissao, Not String.IsNullOrEmpty(_Senha_Permissao), _Possui_Permissao, _Container_Raiz)

                    If _Possui_Permissao = True Then
                        ' With permission granted, the send is tried once more with the same flags
                        ' and the password from the dialog.
                        _Retorno = Await Controlador.Controlador_NFe_Email.Enviar_SyncEmail(True, _Solicita_Senha, _Senha_Permissao)
                    Else
                        ' On refusal the dialog's message is shown with focus set to the send
                        ' button and is kept on the NF-e controller as its last message.
                        S9_Funcoes.Dialogo.Exibir(_Container_Raiz, Tela_Em_Si, "Atenção", _Msg_Erro,,,,,,,B_Enviar,,, TextAlignment.Center)
                        Controlador.Controlador_NFe.Mensagem = _Msg_Erro
                    End If

                End If

        End Select

    End Function

#End Region


End Class

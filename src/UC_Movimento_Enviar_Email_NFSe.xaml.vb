' Shows the e-mail sending panel for a service invoice (NFSe) movement. The constructor wraps the
' given NFSe controller in a send-e-mail controller and makes it the DataContext, so the bound
' controls read from it. The Send button or F2 goes through Iniciar_Envio_Email, which locks
' Tela_Em_Si and awaits Enviar_Email. That method collects the recipient addresses, sends through
' the selected server settings, reports the result in the NFSe controller's messages and dialogs,
' then hides the panel. Side buttons open contact, layout and server editors over _Container_Raiz,
' and their save, back or close events return focus to the matching combo or button.
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports S9_Ambiente.Ambiente

Imports S9_Classe_Dados

Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Strings
Imports S9_Funcoes.Tamanhos_Dialogo_Modal
Imports S9_Funcoes.Modulo_Animacoes

Imports S9_Recursos.Cores

Imports S9_Classes

Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento
Imports System.ComponentModel
Imports S9_Classe_Dados.Enumeradores
Imports S9_Funcoes.Mensagens
Imports S9_Funcoes.Cores
Imports S9_Funcoes.Cores.Funcoes
Imports System.Windows.Threading
Imports System.Net.Mail

Public Class UC_Movimento_Enviar_Email_NFSe
    Inherits System.Windows.Controls.UserControl

#Region "Variáveis"
    ''' <summary>
    ''' Declared but never read or assigned in this class.
    ''' </summary>
    Private _Permissoes_Email As Classe_Movimento_NFSe_Permissoes_Email

    Private _Controlador As Classe_Movimento_Envio_Email_NFSe
    Public ReadOnly Property Controlador As Classe_Movimento_Envio_Email_NFSe
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Only ever written (set to False after an aborted send); nothing in this class reads it.
    ''' </summary>
    Private _Cancelado As Boolean = False
    Public Property Cancelado As Boolean
        Get
            Return _Cancelado
        End Get
        Set(value As Boolean)
            _Cancelado = value
        End Set
    End Property

    ''' <summary>
    ''' _Container_Raiz hosts every child screen and dialog this panel opens, and it receives focus
    ''' when the panel hides. _Container_Desabilitar is stored but not used further here.
    ''' </summary>
    Private _Container_Raiz As Grid
    Private _Container_Desabilitar As Grid

    Private _Identificacao As Identificacao_Documento

    Private _Mensagem_Erro As String = ""

    ''' <summary>
    ''' WithEvents is what lets Tela_Edicao_Layout_Gravou_Layout handle this editor's Gravar_Layout
    ''' event. The editors opened by B_Adicionar_Layout_Email_Click are local instances, not this
    ''' field.
    ''' </summary>
    Private WithEvents _Tela_Layout_Email As Tela_Configuracao_Layout_Email

#End Region

#Region "Construtores"

    Public Sub New(Container_Raiz As Grid, Container_Desabilitar As Grid, Controlador As S9_Classes.Classe_Movimento_NFSe)

        InitializeComponent()

        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar

        ' The wrapper takes the NFSe controller, which stays reachable as
        ' Controlador.Controlador_NFSe and carries the on-screen messages and the selected item.
        _Controlador = New Classe_Movimento_Envio_Email_NFSe(Controlador)

        DataContext = _Controlador

    End Sub

#End Region

#Region "Sub Rotinas"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Hides the panel over 300 ms, then moves focus to the next element in the root container
        ' so keyboard focus is not left on a control that is gone.
        Ocultar_Tela(Me, 300, 0, True,
                     New Opacidade_CallBack(Sub() _Container_Raiz.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next))), False, Nothing)

    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marca o evento como lidato
        e.Handled = True

        Select Case e.Key

            ' F2 follows the same path as clicking Send, including the guard that ignores it while
            ' the button is disabled.
            Case Key.F2

                ' Se o botão de enviar não estiver habilitado, sai
                If Not B_Enviar.IsEnabled Then Exit Sub

                ' Ao apertar o F2 no controle, ele define o foco nele
                B_Enviar.Focus()

                ' e chama o procedimento pra ele
                Call B_Enviar_Click()

            Case Key.Escape

                If Not B_Voltar.IsEnabled Then Exit Sub

                B_Voltar.Focus()

                Call B_Voltar_Click()

            Case Else

                ' Marca o evento como não lidato
                e.Handled = False

        End Select

    End Sub

    Private Sub Button_Abre_Contatos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Abre_Contatos.Click

        ' The dialog gets the client or supplier contact list and the selected item's
        ' Cli_For_Nome. Its Adicionou event passes the chosen contacts to OnContactsAdded.
        Dim ContactsDialog As New UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato(_Container_Raiz, Me.Tela_Em_Si,
                                                               Controlador.Lista_Contatos_Cli_For, Controlador.Controlador_NFSe.Item_Selecionado.Cli_For_Nome, Estilo_Borda_Fundo_Modulos.Padrao)

        Exibir_Tela(ContactsDialog, _Container_Raiz, Me.Tela_Em_Si, True, 300, 0, True, New Opacidade_CallBack(Sub() ContactsDialog.B_Confirmar.Focus()), Nothing, True, Nothing)

        AddHandler ContactsDialog.Adicionou, AddressOf OnContactsAdded
        AddHandler ContactsDialog.Fechou, AddressOf FocusContactsButton

    End Sub

    Private Sub B_Enviar_Click() Handles B_Enviar.Click

        Iniciar_Envio_Email()

    End Sub

#End Region

#Region "Layout"

#Region "Tela Edição Layout"

    Private Sub Tela_Edicao_Layout_Gravou_Layout(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean) Handles _Tela_Layout_Email.Gravar_Layout

        Preparar_Envio_EmailSync(Layout, Tela_Filha)

    End Sub

    Private Sub B_Adicionar_Layout_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Layout_Email.Click

        Dim LayoutEditor As New Tela_Configuracao_Layout_Email()

        ' An order of 0 means no layout is selected, so the editor opens a blank layout; otherwise
        ' it loads the selected layout by its order number. Each branch hooks its own focus
        ' handlers, and Fechou_Tela is hooked in both.
        If Controlador.Ordem_Configuracao_Email_Layout = 0 Then

            LayoutEditor.Exibir_Sem_Tela_Busca(_Container_Raiz, Me.Tela_Em_Si, True, False, True, True, Estilo_Borda_Fundo_Modulos.Padrao)
            LayoutEditor.Editar_Layout(Tipo_Tela_Email.Enviar_Email_NFSe, 0)

            AddHandler LayoutEditor.B_Voltar.Click, AddressOf FocusLayoutComboAfterBack
            AddHandler LayoutEditor.Gravar_Layout, AddressOf FocusLayoutComboAfterAdd

        Else

            LayoutEditor.Exibir_Sem_Tela_Busca(_Container_Raiz, Me.Tela_Em_Si, False, False, True, True, Estilo_Borda_Fundo_Modulos.Padrao)
            LayoutEditor.Editar_Layout(Tipo_Tela_Email.Enviar_Email_NFSe, Controlador.Ordem_Configuracao_Email_Layout)

            AddHandler LayoutEditor.B_Voltar.Click, AddressOf FocusLayoutComboAfterEdit
            AddHandler LayoutEditor.Gravar_Layout, AddressOf FocusLayoutComboAfterSave

        End If

        AddHandler LayoutEditor.Fechou_Tela, AddressOf FocusLayoutComboOnDialogClosed

    End Sub

#End Region

#End Region

#Region "Cadastro de Servidor"

    Private Sub B_Adicionar_Servidor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Servidor.Click

        Dim ServerEditor As New Tela_Configuracoes_Email()

        ServerEditor.Controlador.Nova_Linha()

        ' Same pattern as the layout editor. A new row is always created first, and when a server
        ' is already selected, Editar then loads that server's order into the editor.
        If Controlador.Ordem_Configuracao_Email = 0 Then

            ServerEditor.Exibir_Sem_Tela_Busca(_Container_Raiz, Me.Tela_Em_Si, True, False, True, True, Estilo_Borda_Fundo_Modulos.Padrao)

            AddHandler ServerEditor.B_Voltar.Click, AddressOf FocusEmailComboAfterBack
            AddHandler ServerEditor.Gravar_Servidor, AddressOf FocusEmailComboAfterSave

        Else

            ServerEditor.Exibir_Sem_Tela_Busca(_Container_Raiz, Me.Tela_Em_Si, False, False, True, True, Estilo_Borda_Fundo_Modulos.Padrao)
            ServerEditor.Editar(Controlador.Ordem_Configuracao_Email, True, 0, True)

            AddHandler ServerEditor.B_Voltar.Click, AddressOf FocusEmailComboAfterEditBack
            AddHandler ServerEditor.Gravar_Servidor, AddressOf FocusEmailComboAfterEdit

        End If

        AddHandler ServerEditor.Fechou_Tela, AddressOf FocusEmailComboOnDialogClosed

    End Sub

#End Region

#Region "Eapecificos"

    Private Sub UC_Movimento_Enviar_Email_Varios_Contatos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static in an instance method keeps one flag per control, so the focus move and button
        ' hiding run only on the first Loaded, even if the control is loaded again later.
        Static _focusInitialized As Boolean
        If _focusInitialized Then Return
        _focusInitialized = True

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.[Next]))

        ' Se o e-mail for executado dentro do fiscal, esconde os botões de cadastro
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            B_Adicionar_Layout_Email.Visibility = Windows.Visibility.Collapsed
            B_Adicionar_Servidor.Visibility = Windows.Visibility.Collapsed
            Button_Abre_Contatos.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

    ''' <summary>
    ''' Adds the contacts from the dialog to the controller's list, then puts focus on Send so the
    ''' user can send next.
    ''' </summary>
    Private Sub OnContactsAdded(Contatos As ObjectModel.ObservableCollection(Of Cli_For_Contatos))

        Controlador.Adiciona_Itens(Contatos)

        B_Enviar.Focus()

    End Sub

    Private Sub FocusContactsButton()

        Button_Abre_Contatos.Focus()

    End Sub

    Private Sub FocusLayoutComboAfterAdd()

        Combo_Config_Layout.Focus()

    End Sub

    Private Sub FocusLayoutComboAfterBack()

        Combo_Config_Layout.Focus()

    End Sub

    Private Sub FocusLayoutComboAfterEdit()

        Combo_Config_Layout.Focus()

    End Sub

    Private Sub FocusLayoutComboAfterSave()

        Combo_Config_Layout.Focus()

    End Sub

    Private Sub FocusLayoutComboOnDialogClosed()

        Combo_Config_Layout.Focus()

    End Sub

    Private Sub FocusEmailComboAfterSave()

        Combo_Config_Email.Focus()

    End Sub

    Private Sub FocusEmailComboAfterBack()

        Combo_Config_Email.Focus()

    End Sub

    Private Sub FocusEmailComboAfterEdit()

        Combo_Config_Email.Focus()

    End Sub

    Private Sub FocusEmailComboAfterEditBack()

        Combo_Config_Email.Focus()

    End Sub

    Private Sub FocusEmailComboOnDialogClosed()

        Combo_Config_Email.Focus()

    End Sub

    ''' <summary>
    ''' Async Sub wrapper so the synchronous Gravar_Layout event handler can start the awaitable
    ''' Preparar_Envio_Email.
    ''' </summary>
    Private Async Sub Preparar_Envio_EmailSync(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean)

        Await Preparar_Envio_Email(Layout, Tela_Filha)

    End Sub

#End Region

#Region "Funções"

    ''' <summary>
    ''' Only shows the help panel for the e-mail screen; the layout and Tela_Filha arguments are not
    ''' used.
    ''' </summary>
    Private Async Function Preparar_Envio_Email(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean) As Task

        Exibir_Ajuda("Enviar E-mail.", _Container_Raiz, Me.Tela_Em_Si,
          "Esta tela contém os parâmetros para envio de e-mail dos movimentos. ",
          "Com ela você consegue definir um servidor para envio (remetene), o layout do e-mail em que será enviado.")

    End Function

    ''' <summary>
    ''' Item_Pronto_Enviar gates the whole send. When it is false nothing is locked or shown. Once
    ''' the screen is disabled, Enviar_Email re-enables it on each of its exit paths.
    ''' </summary>
    Private Async Sub Iniciar_Envio_Email()

        ' Se o movimento não estiver pronto, sai
        If Not Controlador.Item_Pronto_Enviar Then Exit Sub

        ' Trava a tela
        Me.Tela_Em_Si.IsEnabled = False

        Await Enviar_Email()

    End Sub

    Private Async Function Enviar_Email() As Task

        Dim Retorno As Boolean

        'Atualiza mensagem na tela
        Controlador.Controlador_NFSe.Mensagem = "Enviando e-mail..."
        S9_Funcoes.Exibir_Aguardar(_Container_Raiz, Me.Tela_Em_Si, Controlador.Controlador_NFSe.Mensagem)

        ' The error text and the abort flag are reset so a previous attempt's failure or abort
        ' does not carry into this send.
        _Mensagem_Erro = ""

        Controlador.Envio_Email_Abortar = False

        ' Emails para enviar
        Dim Emails_Enviar As New List(Of String)

        ' Salva os objetos de anexo
        Dim Objetos_Anexar As New List(Of Attachment)

        ' Pessoas que serão enviados os emails
        For Each Contato In Controlador.Envio_Lista_Contatos

            ' One address per contact, taken in list order. Duplicates are not removed, and an
            ' empty contact list still reaches the send call as an empty list.
            Emails_Enviar.Add(Contato.Email)

        Next


        ' Envia mensagem na tela
        Controlador.Controlador_NFSe.Mensagem = "Enviando e-mail..."
        S9_Funcoes.Exibir_Aguardar(_Container_Raiz, Me.Tela_Em_Si, Controlador.Controlador_NFSe.Mensagem)

        ' Without server settings there is nothing to send through. The error is logged, the
        ' screen is unlocked and a warning is shown, and the panel stays open because the hide
        ' step at the end is skipped.
        If Controlador.Classe_Email_Sync Is Nothing Then

            _Mensagem_Erro = "Configuração de e-mail não encontrado"
            exibir_modulo_excecao(_Mensagem_Erro, "Modulo_Movimento_Email;Enviar_Varios_Emails;", 0)
            Me.Tela_Em_Si.IsEnabled = True

            S9_Funcoes.Dialogo.Exibir(_Container_Raiz, Me.Tela_Em_Si, "Aviso", _Mensagem_Erro)

            Return

        End If

        If Controlador.Envio_Email_Abortar Then

            Controlador.Controlador_NFSe.Mensagem_Final = "Envio de e-mail cancelado"

            S9_Funcoes.Dialogo.Exibir(_Container_Raiz, Tela_Em_Si, "Atenção", Controlador.Controlador_NFSe.Mensagem_Final, Tamanho:=Grande, Retorno_Foco:=B_Enviar)

            Cancelado = False

            Me.Tela_Em_Si.IsEnabled = True

            Controlador.Controlador_NFSe.Mensagem = "Envio de e-mail cancelado."

        Else

            ' Envia mensagem na tela
            Controlador.Controlador_NFSe.Mensagem_Final = "Enviando e-mail"

            ' The e-mail goes to the addresses gathered through the server settings chosen; a failure is shown below.
            Try
                ' Retorno becomes True only when the awaited send completes without throwing. Any
                ' exception's message is kept in _Mensagem_Erro for the failure branch below.
                Await Controlador.Enviar_Email(Controlador.Classe_Email_Sync, Emails_Enviar)
                Retorno = True
                Controlador.Controlador_NFSe.Mensagem_Final = "E-mail enviado."
            Catch ex As Exception
                _Mensagem_Erro = ex.Message
            End Try

        End If

        ' Retorno stays False both on a caught failure and after the abort branch. In both cases a
        ' dialog shows the stored error text before the panel is hidden.
        If Not Retorno Then
            If _Mensagem_Erro <> "" Then
                ' Envia mensagem na tela
                Controlador.Controlador_NFSe.Mensagem_Final = _Mensagem_Erro
            Else
                Controlador.Controlador_NFSe.Mensagem_Final = "Enviando e-mail"
            End If
            S9_Funcoes.Dialogo.Exibir(_Container_Raiz, Tela_Em_Si, "Atenção", _Mensagem_Erro, Tamanho:=Grande, Retorno_Foco:=B_Enviar)

        End If

        ' Success and failure both end here: the panel hides and focus returns to the root
        ' container, then the screen is unlocked.
        Ocultar_Tela(Me, 300, 0, True,
                     New Opacidade_CallBack(Sub() _Container_Raiz.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next))), False, Nothing)

        Me.Tela_Em_Si.IsEnabled = True

    End Function

#End Region

End Class

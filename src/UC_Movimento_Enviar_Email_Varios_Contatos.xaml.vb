' Lets the user send a movement's e-mail to several contacts. The constructor builds a
' Classe_Movimento_Envio_Email from the parent screen's movement controller and binds the control
' to it, and contacts are gathered through a child picker screen. On Enviar (button or F2), the
' permission and validation checks run before the layout screen opens. Saving a layout there
' reaches Grava_Layout_Email, which awaits the controller's send and raises Enviou_Email when the
' returned error text is empty. The server and layout buttons open configuration screens whose
' saves set the controller's selected Ordem values, and all child screens are shown over the
' parent's Grid_Raiz.
Imports S9_Ambiente.Enumerador
Imports System.Resources
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports S9_Funcoes.Movimento_Gerar
Imports System.ComponentModel

Partial Public Class UC_Movimento_Enviar_Email_Varios_Contatos

    ''' <summary>
    ''' Parent screen supplied to the constructor; it provides the root grid for child screens, the
    ''' movement controller, the e-mail permissions and focus movement after this control closes.
    ''' </summary>
    Private _Tela_Pai As ITela_Movimento
    ReadOnly Property Tela_Pai As ITela_Movimento
        Get
            Return Me._Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Created once in the constructor and also used as DataContext, so the XAML bindings and the
    ''' code here read the same contact list and selected Ordem values.
    ''' </summary>
    Private _Controlador As S9_Classes.Classe_Movimento_Envio_Email
    ReadOnly Property Controlador() As S9_Classes.Classe_Movimento_Envio_Email
        Get
            Return Me._Controlador
        End Get
    End Property

#Region " Construtor "

    Public Sub New(ByVal Tela As ITela_Movimento)

        InitializeComponent()

        Me._Tela_Pai = Tela

        ' Requires Tela to be non-null and to already expose its movement controller, since the
        ' e-mail controller is built from it here.
        Me._Controlador = New S9_Classes.Classe_Movimento_Envio_Email(Me.Tela_Pai.Controlador_Movimento, False)
        Me.DataContext = Me._Controlador

    End Sub

#End Region

#Region " Eventos "

    ''' <summary>
    ''' Raised only by Grava_Layout_Email, after the controller's send returns an empty error
    ''' string.
    ''' </summary>
    Event Enviou_Email()

#End Region

#Region " Pops "

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Hides this control with a 300 ms animation, and the parent moves focus onward only once
        ' the hide finishes.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me.Tela_Pai.Mover_Foco_Proximo())

    End Sub

#End Region

#Region " Telao teclado "

    Private Sub Tela_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset in Case Else, so only F2 and Escape are consumed and
        ' every other key keeps routing normally.
        e.Handled = True

        Select Case e.Key

            Case Input.Key.F2
                ' The shortcut respects the button's enabled state, so F2 does nothing while
                ' Enviar is disabled; focus moves to the button first, as a mouse click would.
                If Me.B_Enviar.IsEnabled Then
                    Me.B_Enviar.Focus()
                    Me.B_Enviar_Click()
                End If

            Case Input.Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar.Focus()
                    Me.B_Voltar_Click()
                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region

    Private Sub Button_Abre_Contatos_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Abre_Contatos.Click

        ' A new picker is built on each click, seeded with the controller's current contact list
        ' and the client/supplier name, so its handlers below belong to that one instance.
        Dim Tela As New UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, Controlador.Lista_Contatos_Cli_For, Controlador.Controlador_Movimento.Controlador_Cli_For.Linha.Nome, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Gradiente_Cinza)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, True, , , , Sub() Tela.B_Confirmar.Focus())

        AddHandler Tela.Adicionou, AddressOf OnContactsAdded
        AddHandler Tela.Fechou, AddressOf OnContactWindowClosed

    End Sub

    Private Sub OnContactWindowClosed()

        Me.Button_Abre_Contatos.Focus()

    End Sub

    Private Sub OnContactsAdded(ByVal Contatos As ObjectModel.ObservableCollection(Of S9_Classe_Dados.Cli_For_Contatos))

        ' Chosen contacts are merged into the controller's list, and focus then moves to Enviar as
        ' the next step.
        Me.Controlador.Adiciona_Itens(Contatos)

        Me.B_Enviar.Focus()

    End Sub

    Private Sub B_Enviar_Click() Handles B_Enviar.Click

        ' Earlier field errors are cleared first, so only problems from this attempt stay marked.
        Call S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        ' Control handed to the dialogs below; a blank-field error switches it to the offending
        ' field.
        Dim Botao As Control = Me.B_Enviar

        ' The permission check comes before validation, so a user without PERMITE_ENVIAR_EMAIL
        ' gets the refusal even when fields are blank.
        If Not Me.Tela_Pai.Permissoes_Email.PERMITE_ENVIAR_EMAIL Then

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" + S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para enviar e-mail.",,, False, , , , Botao)
            Return

        End If

        Try

            ' Throws on invalid input, and nothing after it in the Try runs then, so the layout
            ' screen opens only for a valid e-mail.
            Call Me.Controlador.Validar()


            ' The layout screen is restyled here: path area hidden, movement strip shown, borders
            ' and header/footer text given fixed brushes, and all three expanders opened.
            Dim Tela_Layout_Email As New Tela_Configuracao_Layout_Email
            Tela_Layout_Email.Area_Path.Visibility = Windows.Visibility.Collapsed
            Tela_Layout_Email.Faixa_Movimento.Visibility = Windows.Visibility.Visible
            Tela_Layout_Email.Borda_Externa_Campos_Mostrar.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#10000000"))
            Tela_Layout_Email.Borda_Externa_Campos_Mostrar.BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#50000000"))

            Tela_Layout_Email.Borda_Cabecalho.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#10000000"))
            Tela_Layout_Email.Borda_Cabecalho.BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#50000000"))
            Tela_Layout_Email.Borda_Cabecalho2.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#10000000"))
            Tela_Layout_Email.Borda_Cabecalho2.BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#50000000"))
            Tela_Layout_Email.Borda_Rodape.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#10000000"))
            Tela_Layout_Email.Borda_Rodape.BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#50000000"))

            Tela_Layout_Email.Text_Info_Cabecalho.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#333333"))
            Tela_Layout_Email.Text_Info_Cabecalho2.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#333333"))
            Tela_Layout_Email.Text_Info_Rodape.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#333333"))

            Tela_Layout_Email.Expander_Cabecalho1.IsExpanded = True
            Tela_Layout_Email.Expander_Cabecalho2.IsExpanded = True
            Tela_Layout_Email.Expander_Rodape.IsExpanded = True

            Tela_Layout_Email.Margin = New System.Windows.Thickness(60)

            ' The selected layout is loaded and the parent's permissions applied before
            ' Editar_Layout and display, so the screen opens already showing that layout.
            Tela_Layout_Email.Controlador.Acha1(Me.Controlador.Ordem_Configuracao_Email_Layout)
            Tela_Layout_Email.Controlador.Permissoes = Me.Tela_Pai.Permissoes_Email
            Tela_Layout_Email.Editar_Layout(Tipo_Tela_Email.Num_Sequencial, Me.Controlador.Ordem_Configuracao_Email_Layout)
            Tela_Layout_Email.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, False, True, False, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Gradiente_Cinza)

            ' Saving the layout continues the send in Grava_Layout_Email, while closing without
            ' saving only reports that the send was cancelled.
            AddHandler Tela_Layout_Email.Gravar_Layout, AddressOf Me.Grava_Layout_Email
            AddHandler Tela_Layout_Email.Fechou_Tela, AddressOf Me.ShowLayoutCancelledDialog

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Field names map to the control that gets the error mark; both "E-mails" and "Para"
            ' point at Text_Emails. Any other name keeps B_Enviar and marks no field.
            Select Case ex.Nome_Campo

                Case "Configuração para Envio"
                    Botao = Me.Combo_Config_Email
                    Me.Combo_Config_Email.Mensagem_Erro = ex.Message

                Case "Layout do E-mail"
                    Botao = Me.Combo_Config_Layout
                    Me.Combo_Config_Layout.Mensagem_Erro = ex.Message

                Case "E-mails", "Para"
                    Botao = Me.Text_Emails
                    Me.Text_Emails.Mensagem_Erro = ex.Message

            End Select

            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,,, False, , , , Botao)

        Catch ex As Exception

            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,,, False, , , , Botao)

        End Try

    End Sub

    ''' <summary>
    ''' A layout written or taken in the layout screen becomes the e-mail's; after Enviar it is the layout the e-mail
    ''' goes with, as the user left it.
    ''' </summary>
    Private Async Sub Grava_Layout_Email(ByVal Layout As S9_Classe_Dados.Configuracoes_Email_Layout, ByVal Tela_Filha As Boolean)

        ' Example: a saved layout with Ordem 7 becomes the selected layout; a Nothing layout or
        ' Ordem 0 leaves the previous selection.
        If Layout IsNot Nothing AndAlso Layout.Ordem <> 0 Then Me.Controlador.Ordem_Configuracao_Email_Layout = Layout.Ordem

        ' When the controller reports no pending send, the save only updates the selection and
        ' focus returns to the layout combo.
        If Not Me.Controlador.Envio_Pendente Then
            Me.Combo_Config_Layout.Focus()
            Return
        End If

        ' The layout object itself, possibly Nothing, is passed to the send, which returns an
        ' error text where an empty string means success.
        Dim Erro As String = Await Me.Controlador.Enviar_Email(Layout)

        S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, "Atenção", If(Erro = "", "E-mail enviado.", Erro),,, False, , , , Me.B_Enviar)
        If Erro = "" Then RaiseEvent Enviou_Email()

    End Sub

    ''' <summary>A server written in the server screen becomes the one the e-mail goes with.</summary>
    Private Sub Grava_Servidor_Email(ByVal Servidor As S9_Classe_Dados.Configuracoes_Email)

        ' A Nothing server or Ordem 0 keeps the current selection, and focus returns to the server
        ' combo either way.
        If Servidor IsNot Nothing AndAlso Servidor.Ordem <> 0 Then Me.Controlador.Ordem_Configuracao_Email = Servidor.Ordem
        Me.Combo_Config_Email.Focus()

    End Sub

    Private Sub ShowLayoutCancelledDialog()

        S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, "Atenção", "Envio de e-mail cancelado.",,, False, , , , Me.B_Enviar)

    End Sub

    Private Sub B_Adicionar_Layout_Email_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Layout_Email.Click

        Dim Tela_Layout_Email As New Tela_Configuracao_Layout_Email
        Tela_Layout_Email.Margin = New System.Windows.Thickness(60)

        ' An Ordem of 0 means no layout is selected, so the screen opens in new-record mode;
        ' otherwise it opens on the selected layout.
        If Me.Controlador.Ordem_Configuracao_Email_Layout = 0 Then

            Call Tela_Layout_Email.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, True, False, True, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Gradiente_Cinza_Escuro)
            Call Tela_Layout_Email.Editar_Layout(Tipo_Tela_Email.Num_Sequencial)

            AddHandler Tela_Layout_Email.B_Voltar.Click, Sub() Me.Tela_Pai.Mover_Foco_Proximo()
            ' This is the same handler the send path uses, so whether saving here also sends
            ' depends on the controller's Envio_Pendente.
            AddHandler Tela_Layout_Email.Gravar_Layout, AddressOf Me.Grava_Layout_Email

        Else

            Call Tela_Layout_Email.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, False, False, True, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Gradiente_Cinza_Escuro)
            Call Tela_Layout_Email.Editar_Layout(Tipo_Tela_Email.Num_Sequencial, Me.Controlador.Ordem_Configuracao_Email_Layout)

            AddHandler Tela_Layout_Email.B_Voltar.Click, Sub() Me.Combo_Config_Layout.Focus()
            AddHandler Tela_Layout_Email.Gravar_Layout, AddressOf Me.Grava_Layout_Email

        End If
        
        ' Attached in both branches, so closing the screen always returns focus to the layout
        ' combo.
        AddHandler Tela_Layout_Email.Fechou_Tela, Sub()
                                                      Me.Combo_Config_Layout.Focus()
                                                  End Sub

    End Sub

    Private Sub B_Adicionar_Servidor_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Servidor.Click

        Dim Tela_Configuracoes_Email As New Tela_Configuracoes_Email
        ' A new row is prepared before display; when a server is already selected, Editar then
        ' opens that record in its place.
        Tela_Configuracoes_Email.Controlador.Nova_Linha()
        Tela_Configuracoes_Email.Margin = New System.Windows.Thickness(60)

        ' Same split as the layout button: Ordem 0 opens a new server record, and any other value
        ' edits the selected one.
        If Me.Controlador.Ordem_Configuracao_Email = 0 Then

            Call Tela_Configuracoes_Email.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, True, False, True, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Gradiente_Cinza_Escuro)

            AddHandler Tela_Configuracoes_Email.B_Voltar.Click, Sub() Me.Tela_Pai.Mover_Foco_Proximo()
            AddHandler Tela_Configuracoes_Email.Gravar_Servidor, AddressOf Me.Grava_Servidor_Email

        Else

            Call Tela_Configuracoes_Email.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, False, False, True, True, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Gradiente_Cinza_Escuro)
            Call Tela_Configuracoes_Email.Editar(Me.Controlador.Ordem_Configuracao_Email, True, 0, True)

            AddHandler Tela_Configuracoes_Email.B_Voltar.Click, Sub() Me.Combo_Config_Email.Focus()
            AddHandler Tela_Configuracoes_Email.Gravar_Servidor, AddressOf Me.Grava_Servidor_Email

        End If

        AddHandler Tela_Configuracoes_Email.Fechou_Tela, Sub() Me.Combo_Config_Email.Focus()


    End Sub

    Dim _initialFocusSet As Boolean
    Private Sub UC_Movimento_Enviar_Email_Varios_Contatos_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree, so the flag keeps
        ' focus from being reset after the first load.
        If Me._initialFocusSet Then Return
        Me._initialFocusSet = True

        ' Focus moves to the first focusable element in tab order, which lets the F2 and Escape
        ' shortcuts work without a click.
        Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub

End Class

' A WPF user control that collects the settings for emailing a movement's ticket as a PDF and then
' starts the send. The constructor wraps the parent screen's movement controller in a
' Classe_Movimento_Envio_Email and makes it the DataContext, so the combos and the e-mail box bind
' to it. Pressing send (button or F2) checks the parent's e-mail permission and runs
' Controlador.Validar. It then opens a layout screen whose save event sends through
' Enviar_Email_Ticket and whose close event reports a cancel. The contact, layout and server
' screens open over the parent's Grid_Raiz, and their events hand focus back to the matching
' control here.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Recursos
Public Class UC_Movimento_Enviar_Email_Ticket_PDF

    ''' <summary>
    ''' Parent screen. It supplies the Grid_Raiz that hosts every child screen and dialog here, the
    ''' e-mail permissions, the movement controller and the Mover_Foco_Proximo focus step.
    ''' </summary>
    Private _Tela_Pai As ITela_Movimento

    Public ReadOnly Property Tela_Pai As ITela_Movimento
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Bound as DataContext. It holds the chosen configuration orders and the contact list,
    ''' validates them and performs the send.
    ''' </summary>
    Private _Controlador As Classe_Movimento_Envio_Email

    Public ReadOnly Property Controlador As Classe_Movimento_Envio_Email
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' WPF can raise Loaded more than once, for example when the control is re-added to the visual
    ''' tree. This flag keeps the filter setup and the search from repeating.
    ''' </summary>
    Private _isLoaded As Boolean

    Public Sub New(ByVal Tela As ITela_Movimento)

        InitializeComponent()

        ' Adicione qualquer instrução de inicialização após a chamada de InitializeComponent().

        Me._Tela_Pai = Tela
        ' This must come after _Tela_Pai is assigned, because the Tela_Pai property only reads
        ' that field and would return Nothing before it.
        Me._Controlador = New Classe_Movimento_Envio_Email(Tela_Pai.Controlador_Movimento, True)

        ' Set after the controller exists, so the XAML bindings resolve against this instance from
        ' the start.
        Me.DataContext = Me.Controlador

        ' The ticket layout combo starts with no selection.
        Me.Combo_Config_Impressao_Ticket.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Hides this control through the animation module and passes FocusNextAfterHide as the
    ''' callback, so focus moves on in the parent screen.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf FocusNextAfterHide, False, Nothing)

    End Sub

    Private Sub FocusNextAfterHide()

        Tela_Pai.Mover_Foco_Proximo()

    End Sub

    ''' <summary>
    ''' Handled is set first and only cleared in Case Else, so F2 and Escape stop here and every
    ''' other key keeps routing. In the single-line If, both statements after the colon belong to
    ''' Then, so a disabled button neither takes focus nor runs its handler.
    ''' </summary>
    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If B_Enviar.IsEnabled Then B_Enviar.Focus() : B_Enviar_Click()

            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar.Focus() : B_Voltar_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Opens the contact picker with the controller's contact list and the current client/supplier
    ''' name. The handlers are attached after display because the picker only raises them later, on
    ''' user action.
    ''' </summary>
    Private Sub Button_Abre_Contatos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Abre_Contatos.Click

        Dim Tela_Adiciona_Contatos As New UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato(Tela_Pai.Grid_Raiz, Tela_Em_Si, Me.Controlador.Lista_Contatos_Cli_For, Me.Controlador.Controlador_Movimento.Controlador_Cli_For.Linha.Nome, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)

        Modulo_Animacoes.Exibir_Tela(Tela_Adiciona_Contatos, Tela_Pai.Grid_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf Tela_Adiciona_Contatos.B_Confirmar.Focus, Nothing, True, Nothing)

        AddHandler Tela_Adiciona_Contatos.Adicionou, AddressOf OnContactsAdded
        AddHandler Tela_Adiciona_Contatos.Fechou, AddressOf OnContactsClosed

    End Sub

    ''' <summary>
    ''' Merges the picked contacts into the controller, then moves focus to the send button.
    ''' </summary>
    Private Sub OnContactsAdded(ByVal Contatos As ObservableCollection(Of Cli_For_Contatos))

        Me.Controlador.Adiciona_Itens(Contatos)
        Me.B_Enviar.Focus()

    End Sub

    Private Sub OnContactsClosed()

        Me.Button_Abre_Contatos.Focus()

    End Sub

    ''' <summary>
    ''' Performs the first half of sending; the email itself goes out only when the layout screen
    ''' raises Gravar_Layout.
    ''' </summary>
    Private Sub B_Enviar_Click() Handles B_Enviar.Click

        Limpa_Mensagens_Erro(Me)

        'verifica permissao'

        If Not Tela_Pai.Permissoes_Email.PERMITE_ENVIAR_EMAIL Then
            Dim msg As String = "O funcionário '{0}' não tem permissão para enviar e-mail."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", String.Format(msg, Ambiente.Usuario_Atual.Instancia.Apelido), Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The wait indicator covers validation and the building of the layout screen. Finally
        ' hides it on every path, including the early failures.
        Dim Espera As New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Pai.Grid_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        ' The control handed to the error dialog. It stays B_Enviar unless the validation error
        ' names a field that maps to a control below.
        Dim Motivo_Erro As Control = B_Enviar
        Try
            'verifica layout'
            Controlador.Validar()
            Dim Config_Email_Layout As New Tela_Configuracao_Layout_Email
            Config_Email_Layout.Area_Path.Visibility = Visibility.Collapsed
            Config_Email_Layout.Faixa_Movimento.Visibility = Visibility.Visible

            ' #10000000 is black at alpha 0x10 (16 of 255, about 6%) for a faint tint. #50000000
            ' is alpha 0x50 (80 of 255, about 31%) for the borders. The same pair is used for
            ' every section below.
            Config_Email_Layout.Borda_Externa_Campos_Mostrar.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#10000000"), Color))
            Config_Email_Layout.Borda_Externa_Campos_Mostrar.BorderBrush = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#50000000"), Color))

            Config_Email_Layout.Borda_Cabecalho.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#10000000"), Color))
            Config_Email_Layout.Borda_Cabecalho.BorderBrush = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#50000000"), Color))


            Config_Email_Layout.Borda_Cabecalho2.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#10000000"), Color))
            Config_Email_Layout.Borda_Cabecalho2.BorderBrush = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#50000000"), Color))


            Config_Email_Layout.Borda_Rodape.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#10000000"), Color))
            Config_Email_Layout.Borda_Rodape.BorderBrush = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#50000000"), Color))

            Config_Email_Layout.Text_Info_Cabecalho.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#333333"), Color))
            Config_Email_Layout.Text_Info_Cabecalho2.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#333333"), Color))
            Config_Email_Layout.Text_Info_Rodape.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#333333"), Color))


            Config_Email_Layout.Margin = New Thickness(60)
            ' Loads the layout record for the chosen order, then opens it for editing as
            ' Etiqueta_Contato with that same order.
            Config_Email_Layout.Controlador.Acha1(Controlador.Ordem_Configuracao_Email_Layout)
            Config_Email_Layout.Editar_Layout(Enumerador.Tipo_Tela_Email.Etiqueta_Contato, Controlador.Ordem_Configuracao_Email_Layout)
            Config_Email_Layout.Exibir_Sem_Tela_Busca(Tela_Pai.Grid_Raiz, Tela_Em_Si, False, True, False, True, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)

            ' Saving the layout triggers the actual send. Closing the screen is reported as a
            ' cancellation.
            AddHandler Config_Email_Layout.Gravar_Layout, AddressOf StartSendEmail
            AddHandler Config_Email_Layout.Fechou_Tela, AddressOf ShowCancelDialogOnLayoutClose
        Catch ex As Validacao.Campo_Obrigatorio_Branco

            ' "E-mails" and "Para" both point at Text_Emails. A name that matches no case sets no
            ' field message and leaves Motivo_Erro on B_Enviar.
            Select Case ex.Nome_Campo
                Case "Configuração para Envio"
                    Motivo_Erro = Combo_Config_Email
                    Combo_Config_Email.Mensagem_Erro = ex.Message
                Case "Layout do Ticket"
                    Motivo_Erro = Combo_Config_Impressao_Ticket
                    Combo_Config_Impressao_Ticket.Mensagem_Erro = ex.Message
                Case "Layout do E-mail"
                    Motivo_Erro = Combo_Config_Layout
                    Combo_Config_Layout.Mensagem_Erro = ex.Message
                Case "E-mails", "Para"
                    Motivo_Erro = Text_Emails
                    Text_Emails.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Motivo_Erro, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Any other failure, including one raised while building the layout screen, shows an
            ' "Erro" dialog tied to Motivo_Erro.
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Motivo_Erro, Nothing, "", TextAlignment.Center, False, True, False)
        Finally
            Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Enviar_Email_Ticket reports failure as a non-blank message, not as an exception. Rethrowing
    ''' that message lets one catch show both kinds of error. A blank or whitespace-only result
    ''' means success, and nothing is displayed.
    ''' </summary>
    Private Async Sub StartSendEmail()

        Try
            Dim M As String = Me.Controlador.Enviar_Email_Ticket()
            If Not String.IsNullOrWhiteSpace(M) Then Throw New Exception(M)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    ''' <summary>
    ''' Runs when the layout screen raises Fechou_Tela and tells the user the send was cancelled.
    ''' </summary>
    Private Sub ShowCancelDialogOnLayoutClose()

        Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Em_Si, "Atenção", "Envio de e-mail cancelado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Enviar, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' With Ordem_Configuracao_Email_Layout = 0 (nothing chosen), the screen opens with order 0 and
    ''' Etiqueta_Contato. Otherwise it edits the chosen order as Resposta_Email. Both branches fix
    ''' the size at 908x530 and return focus to Combo_Config_Layout on save or close.
    ''' </summary>
    Private Sub B_Adicionar_Layout_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Layout_Email.Click

        Dim Tela_Configuracao_Layout As New Tela_Configuracao_Layout_Email


        If Me.Controlador.Ordem_Configuracao_Email_Layout = 0 Then
            ' Exibe no grid principal no código.
            Tela_Configuracao_Layout.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Tela_Em_Si, True, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)

            Tela_Configuracao_Layout.Editar_Layout(Enumerador.Tipo_Tela_Email.Etiqueta_Contato, 0)

            Tela_Configuracao_Layout.Width = 908
            Tela_Configuracao_Layout.Height = 530
            AddHandler Tela_Configuracao_Layout.B_Voltar.Click, AddressOf MoveParentFocusNext
            AddHandler Tela_Configuracao_Layout.Gravar_Layout, AddressOf FocusLayoutComboFromLayoutSave

        Else
            ' Exibe no grid principal no código.
            Tela_Configuracao_Layout.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Tela_Em_Si, False, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)

            Tela_Configuracao_Layout.Editar_Layout(Enumerador.Tipo_Tela_Email.Resposta_Email, Me.Controlador.Ordem_Configuracao_Email_Layout)
            Tela_Configuracao_Layout.Width = 908
            Tela_Configuracao_Layout.Height = 530
            AddHandler Tela_Configuracao_Layout.B_Voltar.Click, AddressOf MoveParentFocusNext
            AddHandler Tela_Configuracao_Layout.Gravar_Layout, AddressOf FocusLayoutComboFromLayoutEditor

        End If

        ' Quando fecha a tela de configuração do ticket.  Ele volta o foco para o combo box que abre essa tela para ela.
        AddHandler Tela_Configuracao_Layout.Fechou_Tela, AddressOf FocusLayoutComboAfterAddLayout

    End Sub

    ''' <summary>
    ''' Nova_Linha runs before the branch. With order 0 the fresh line is shown as is; otherwise
    ''' Editar loads the chosen server configuration over it. Saving or closing returns focus to
    ''' Combo_Config_Email.
    ''' </summary>
    Private Sub B_Adicionar_Servidor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Servidor.Click
        Dim Tela_Conf_Email = New Tela_Configuracoes_Email
        Tela_Conf_Email.Controlador.Nova_Linha()

        If Me.Controlador.Ordem_Configuracao_Email = 0 Then
            Tela_Conf_Email.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Tela_Em_Si, True, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
            Tela_Conf_Email.Width = 908
            Tela_Conf_Email.Height = 530
            AddHandler Tela_Conf_Email.B_Voltar.Click, AddressOf MoveParentFocusNext
            AddHandler Tela_Conf_Email.Gravar_Servidor, AddressOf FocusEmailComboFromEmailSave

        Else
            Tela_Conf_Email.Exibir_Sem_Tela_Busca(Me.Tela_Pai.Grid_Raiz, Tela_Em_Si, False, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
            Tela_Conf_Email.Editar(Me.Controlador.Ordem_Configuracao_Email, True, 0, True)
            Tela_Conf_Email.Width = 908
            Tela_Conf_Email.Height = 530
            AddHandler Tela_Conf_Email.B_Voltar.Click, AddressOf MoveParentFocusNext
            AddHandler Tela_Conf_Email.Gravar_Servidor, AddressOf FocusEmailComboFromEmailEditor
        End If

        AddHandler Tela_Conf_Email.Fechou_Tela, AddressOf FocusEmailComboAfterServerAdd
    End Sub

    ''' <summary>
    ''' Bound to the child screens' back buttons, so leaving them advances focus in the parent
    ''' screen.
    ''' </summary>
    Private Sub MoveParentFocusNext()

        _Tela_Pai.Mover_Foco_Proximo()

    End Sub

    ''' <summary>
    ''' The three layout-focus methods below do the same thing. Each is bound to a different
    ''' child-screen event.
    ''' </summary>
    Private Sub FocusLayoutComboFromLayoutEditor()

        Combo_Config_Layout.Focus()

    End Sub

    Private Sub FocusLayoutComboFromLayoutSave()

        Combo_Config_Layout.Focus()

    End Sub

    Private Sub FocusLayoutComboAfterAddLayout()

        Combo_Config_Layout.Focus()

    End Sub

    ''' <summary>
    ''' The three e-mail-focus methods below likewise all focus Combo_Config_Email, one per
    ''' server-screen event.
    ''' </summary>
    Private Sub FocusEmailComboFromEmailEditor()

        Combo_Config_Email.Focus()

    End Sub

    Private Sub FocusEmailComboFromEmailSave()

        Combo_Config_Email.Focus()

    End Sub

    Private Sub FocusEmailComboAfterServerAdd()

        Combo_Config_Email.Focus()

    End Sub

    ''' <summary>
    ''' Skipped after the first run by the _isLoaded guard.
    ''' </summary>
    Private Sub UC_Movimento_Enviar_Email_Varios_Contatos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If _isLoaded Then Exit Sub
        _isLoaded = True

        ' In PDF mode, Tipo_Ticket is the only filter type set to True before Executa_Pesquisa
        ' runs the layout search.
        If Controlador.Imprimindo_Pdf Then
            Controlador.Controlador_Layout_Configuravel.Controlador_Filtro.Tipo_Ticket = True
            Controlador.Controlador_Layout_Configuravel.Controlador_Filtro.Tipo_Boleto = False
            Controlador.Controlador_Layout_Configuravel.Controlador_Filtro.Tipo_Carne = False
            Controlador.Controlador_Layout_Configuravel.Controlador_Filtro.Tipo_Etiqueta_Mala_Direta = False
            Controlador.Controlador_Layout_Configuravel.Controlador_Filtro.Tipo_Etiqueta_Produtos = False
            Controlador.Controlador_Layout_Configuravel.Controlador_Filtro.Tipo_Nota = False
            Controlador.Controlador_Layout_Configuravel.Controlador_Filtro.Tipo_Recibo = False
            Controlador.Controlador_Layout_Configuravel.Controlador_Filtro.Tipo_Ticket_Os = False

            Controlador.Controlador_Layout_Configuravel.Executa_Pesquisa(Nothing, 0, False, False, False, False, False)
        End If

        ' A Next traversal request from the control itself moves keyboard focus into its first
        ' focusable element.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub
End Class

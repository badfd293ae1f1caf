' Hosts the e-mail sending panel for a generic controller that supplies permissions, validation,
' layout and server identifiers, and binds the panel to that controller. Pressing Send or F2
' checks the permission, asks the controller to validate, then opens a layout screen loaded with
' the controller's layout. Saving that layout hands it to Prosseguir_Enviar_Email, while closing
' it cancels the send through the controller. Side buttons open layout or server configuration
' screens, in create or edit mode depending on whether the controller's identifier is zero. Back
' or Escape hides the panel and refocuses the caller's control.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Telas.Tela_Configuracao_Layout_Email
Imports S9_Classes.Classe_Configuracoes_Email_Layout
Imports System.ComponentModel
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Classes.Classe_Contas
Imports S9_Excecao
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class UC_Enviar_Email(Of Tipo_Controlador As {S9_Classes.IEnvio_Email, JaltaRio_Classe_Dados.BindableBase})
    Inherits UC_Enviar_Email

    ''' <summary>
    ''' Control focused after Back hides the panel; may be Nothing, in which case focus is left
    ''' alone.
    ''' </summary>
    Private _Retorno_Foco As Windows.Controls.Control
    ''' <summary>
    ''' Grid that hosts every dialog and child screen this panel opens.
    ''' </summary>
    Private _Container_Raiz As Windows.Controls.Grid
    Private _Container_Desabilitar As Windows.Controls.Grid
    ''' <summary>
    ''' Border style chosen at construction; it also decides whether the layout screen gets the
    ''' light theme, and it is passed on when that screen is shown.
    ''' </summary>
    Private _Estilo_Borda_Fundo As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos
    Private _Controlador As Tipo_Controlador
    ''' <summary>
    ''' WithEvents lets the Handles clauses follow whichever instance is assigned; each Send click
    ''' assigns a fresh screen, which detaches the previous one's handlers.
    ''' </summary>
    Private WithEvents _Tela_Layout_Email As Tela_Configuracao_Layout_Email
    Private WithEvents _Tela_Verifica_Email As UC_Movimento_Visualiza_Email_Criado
    Public Property Controlador As Tipo_Controlador
        Get
            Return _Controlador
        End Get
        Set(value As Tipo_Controlador)
            _Controlador = value
        End Set
    End Property

    Public Sub New(ByVal Container_Raiz As Windows.Controls.Grid, ByVal Container_Desabilitar As Windows.Controls.Grid,
                   ByVal Controlador As Tipo_Controlador, ByVal Titulo As String, ByVal Estilo_Borda_Fundo As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos, ByVal Retorno_Foco As Windows.Controls.Control)
        Me.Controlador = Controlador
        Carregar_Borda_Fundo(Estilo_Borda_Fundo)
        ' An empty or Nothing title keeps the header text already in the markup.
        If Not String.IsNullOrEmpty(Titulo) Then
            Me.Texto_Cabecalho.Text = Titulo
        End If
        Me._Estilo_Borda_Fundo = Estilo_Borda_Fundo
        Me._Retorno_Foco = Retorno_Foco
        Me._Container_Raiz = Container_Raiz
        Me._Container_Desabilitar = Container_Desabilitar
        ' Set last, so the panel's bindings resolve against the controller.
        Me.DataContext = Me.Controlador
    End Sub

    Private Sub Carregar_Borda_Fundo(Estilo As Ambiente.Estilo_Borda_Fundo_Modulos)
        ' Nenhum skips the lookup and keeps the existing style. Other values use their name from
        ' Ler_Nome as the resource key, and a Nothing result also leaves the style untouched.
        If Not Estilo = Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum Then
            Dim Borda = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Estilo))
            If Not Borda Is Nothing Then Me.Bordar_Fundo.Style = Borda
        End If
    End Sub
    ''' <summary>
    ''' Loads the dictionary at the relative pack path on every call, with no caching, and returns
    ''' the entry under the key as Object.
    ''' </summary>
    Private Function Dicionario_Recursos(url As String, item As String)
        Dim myResourceDictionary As ResourceDictionary
        Dim uri As New Uri(url, UriKind.Relative)
        myResourceDictionary = Application.LoadComponent(uri)
        Dim novo_objeto = New Object
        novo_objeto = myResourceDictionary(item)
        Return novo_objeto
    End Function

    ''' <summary>
    ''' Builds the layout screen for the send flow: path area hidden, movement strip shown and all
    ''' three expanders opened.
    ''' </summary>
    Private Function Instanciar_Tela_Layout_Email() As Tela_Configuracao_Layout_Email
        Dim Tela As Tela_Configuracao_Layout_Email = New Tela_Configuracao_Layout_Email
        Tela.Area_Path.Visibility = Visibility.Collapsed
        Tela.Faixa_Movimento.Visibility = Visibility.Visible
        ' Every style except RGB gets a light theme: backgrounds #10000000 (black at alpha 0x10,
        ' about 6% opacity), borders #50000000 (alpha 0x50, about 31%) and dark gray #333333 text.
        ' RGB keeps the screen's own colors.
        If Me._Estilo_Borda_Fundo <> Ambiente.Estilo_Borda_Fundo_Modulos.RGB Then
            Tela.Borda_Externa_Campos_Mostrar.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#10000000"))
            Tela.Borda_Externa_Campos_Mostrar.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#50000000"))
            Tela.Borda_Cabecalho.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#10000000"))
            Tela.Borda_Cabecalho.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#50000000"))
            Tela.Borda_Cabecalho2.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#10000000"))
            Tela.Borda_Cabecalho2.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#50000000"))
            Tela.Borda_Rodape.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#10000000"))
            Tela.Borda_Rodape.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#50000000"))
            Tela.Text_Info_Cabecalho.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333333"))
            Tela.Text_Info_Cabecalho2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333333"))
            Tela.Text_Info_Rodape.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333333"))
        End If
        Tela.Expander_Cabecalho1.IsExpanded = True
        Tela.Expander_Cabecalho2.IsExpanded = True
        Tela.Expander_Rodape.IsExpanded = True
        Return Tela
    End Function

    ''' <summary>
    ''' Closing either screen without proceeding counts as a cancellation: the controller is told
    ''' first, then a notice is shown with B_Enviar passed to the dialog.
    ''' </summary>
    Private Sub Tela_Conferencia_Email_Fechou_Tela() Handles _Tela_Layout_Email.Fechou_Tela, _Tela_Verifica_Email.Fechou

        Me.Controlador.Cancelou_Enviar_Email()
        S9_Funcoes.Dialogo.Exibir(Me._Container_Raiz, Me.Tela_Em_Si, "Atenção", "Envio de e-mail cancelado.",
                               Nothing, Nothing, False, "", 1, Nothing,
                               Me.B_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    ''' <summary>
    ''' Saving the layout is the step that continues the send; the Tela_Filha flag is ignored.
    ''' </summary>
    Private Sub _Tela_Layout_Email_Gravar_Layout(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean) Handles _Tela_Layout_Email.Gravar_Layout
        Prosseguir_Enviar_Email(Layout)
    End Sub

    ''' <summary>
    ''' Confirmation on the verification screen performs the actual send.
    ''' </summary>
    Private Sub _Tela_Verifica_Email_Prosseguiu() Handles _Tela_Verifica_Email.Prosseguiu
        Enviar_Email()
    End Sub

    Private Sub B_Enviar_Click() Handles B_Enviar.Click
        ' Clears error marks left by a previous attempt.
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
        Dim Controle_Foco As Windows.Controls.Control = Me.B_Enviar
        ' Permission is checked before validation, so a user without it never reaches the layout
        ' screen.
        If Not Me.Controlador.Permissoes.PERMITE_ENVIAR_EMAIL Then
            S9_Funcoes.Dialogo.Exibir(Me._Container_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar e-mail.",
                               Nothing, Nothing, False, "", 1, Nothing,
                               Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        Try
            ' Validar throws on bad input, and anything thrown here or while building the screen
            ' is caught below, so the layout screen only opens after validation passes.
            Me.Controlador.Validar()
            Me._Tela_Layout_Email = Me.Instanciar_Tela_Layout_Email
            ' The screen's controller loads the chosen layout and shares this controller's
            ' permission set before editing starts.
            Me._Tela_Layout_Email.Controlador.Acha1(Me.Controlador.Ordem_Configuracao_Email_Layout)
            Me._Tela_Layout_Email.Controlador.Permissoes = Me.Controlador.Permissoes
            Me._Tela_Layout_Email.Editar_Layout(Me.Controlador.Tipo, Me.Controlador.Ordem_Configuracao_Email_Layout)
            Me._Tela_Layout_Email.Exibir_Sem_Tela_Busca(Me._Container_Raiz, Me.Tela_Em_Si, False, True, False, True, Me._Estilo_Borda_Fundo)
        Catch emptyex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Select Case emptyex.Nome_Campo
                Case "Configuração para Envio"
                    Controle_Foco = Me.Combo_Config_Email
                    Me.Combo_Config_Email.Mensagem_Erro = emptyex.Message
                Case "Layout do E-mail"
                    Controle_Foco = Me.Combo_Config_Layout
                    Me.Combo_Config_Layout.Mensagem_Erro = emptyex.Message
                Case "Layout do Ticket"
                    Controle_Foco = Me.Combo_Layout_Ticket
                    Me.Combo_Layout_Ticket.Mensagem_Erro = emptyex.Message
                Case "E-mails", "Para"
                    Controle_Foco = Me.Text_Emails
                    Me.Text_Emails.Mensagem_Erro = emptyex.Message
            End Select
            S9_Funcoes.Dialogo.Exibir(Me._Container_Raiz, Me.Tela_Em_Si, "Atenção", emptyex.Message,
                               Nothing, Nothing, False, "", 1, Nothing,
                               Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Other failures only show their message, with B_Enviar passed to the dialog.
            S9_Funcoes.Dialogo.Exibir(Me._Container_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,
                               Nothing, Nothing, False, "", 1, Nothing,
                               Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Adicionar_Layout_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Layout_Email.Click
        ' A new screen is created per click, and its handlers are lambdas tied to that instance
        ' only.
        Dim Tela = New Tela_Configuracao_Layout_Email
        ' Identifier 0 means no layout is selected, so the screen opens in new mode and saving
        ' includes a layout. Otherwise the selected layout is opened and saving alters it.
        If Me.Controlador.Ordem_Configuracao_Email_Layout = 0 Then
            Tela.Exibir_Sem_Tela_Busca(Me._Container_Raiz, Me.Tela_Em_Si, True, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.RGB)
            Tela.Editar_Layout(Me.Controlador.Tipo, 0)
            AddHandler Tela.B_Voltar.Click, Sub() S9_Funcoes.Modulo_Animacoes.Ocultar_TelaFilha(Tela, 300, 0,, S9_Funcoes.Animacoes.Tipo_Animacao.RemoveUsingLayout)
            AddHandler Tela.Gravar_Layout, Sub(Layout, tela_filha) Controlador_Incluir_Layout_Email(Layout)
        Else
            Tela.Exibir_Sem_Tela_Busca(Me._Container_Raiz, Me.Tela_Em_Si, False, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.RGB)
            Tela.Editar_Layout(Me.Controlador.Tipo, Me.Controlador.Ordem_Configuracao_Email_Layout)
            AddHandler Tela.B_Voltar.Click, Sub() S9_Funcoes.Modulo_Animacoes.Ocultar_TelaFilha(Tela, 300, 0,, S9_Funcoes.Animacoes.Tipo_Animacao.RemoveUsingLayout)
            AddHandler Tela.Gravar_Layout, Sub(Layout, tela_filha) Controlador_Alterar_Layout_Email(Layout)
        End If
        ' On close, focus returns to the layout combo in either mode.
        AddHandler Tela.Fechou_Tela, Sub() Me.Combo_Config_Layout.Focus()
    End Sub

    Private Sub B_Adicionar_Servidor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Servidor.Click
        Dim Tela As Tela_Configuracoes_Email = New Tela_Configuracoes_Email
        ' Nova_Linha runs before the mode is chosen; the edit branch then calls Editar to load the
        ' existing configuration by its identifier.
        Tela.Controlador.Nova_Linha()
        ' Same rule as layouts: identifier 0 includes a new server configuration, and any other
        ' value edits the existing one.
        If Me.Controlador.Ordem_Configuracao_Email = 0 Then
            Tela.Exibir_Sem_Tela_Busca(Me._Container_Raiz, Me.Tela_Em_Si, True, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.RGB)
            AddHandler Tela.B_Voltar.Click, Sub() S9_Funcoes.Modulo_Animacoes.Ocultar_TelaFilha(Tela, 300, 0,, S9_Funcoes.Animacoes.Tipo_Animacao.RemoveUsingLayout)
            AddHandler Tela.Gravar_Servidor, Sub(Servidor) Controlador_Incluir_Configuracoes_Email(Servidor)
        Else
            Tela.Exibir_Sem_Tela_Busca(Me._Container_Raiz, Me.Tela_Em_Si, False, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.RGB)
            Tela.Editar(Me.Controlador.Ordem_Configuracao_Email, True, 0, True)
            AddHandler Tela.B_Voltar.Click, Sub() S9_Funcoes.Modulo_Animacoes.Ocultar_TelaFilha(Tela, 300, 0,, S9_Funcoes.Animacoes.Tipo_Animacao.RemoveUsingLayout)
            AddHandler Tela.Gravar_Servidor, Sub(Servidor) Controlador_Alterar_Configuracoes_Email(Servidor)
        End If
        AddHandler Tela.Fechou_Tela, Sub() Me.Combo_Config_Email.Focus()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Animates the panel out, and once it is hidden, focuses the caller's control if one was
        ' given.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                     If Me._Retorno_Foco IsNot Nothing Then
                                                                         Me._Retorno_Foco.Focus()
                                                                     End If
                                                                 End Sub, False, Nothing)
    End Sub

    Private Sub UC_Enviar_Email_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front, so F2 and Escape are consumed even when the target button is
        ' disabled; only other keys fall through.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' Focus moves to the button before its click logic runs, matching a mouse click.
                If Me.B_Enviar.IsEnabled Then
                    Me.B_Enviar.Focus()
                    Me.B_Enviar_Click()
                End If
            Case Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar.Focus()
                    Me.B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Enviar_Email_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per panel, so the initial focus move
        ' happens only on the first Loaded, not when the panel is loaded again.
        Static _focusMoved As Boolean
        If _focusMoved Then Exit Sub
        _focusMoved = True
        ' Moves focus to the next focusable element inside the panel.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub B_Abre_Contatos_Click(sender As Object, e As RoutedEventArgs) Handles B_Abre_Contatos.Click
        Me.Carregar_Tela_Abre_Contatos()
    End Sub
End Class

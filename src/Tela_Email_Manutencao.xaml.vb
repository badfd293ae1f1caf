' Shows the sent e-mails of the selected company in a grid, pages through them and removes or
' marks them as printed. A controller is created with the screen and set as its DataContext, so
' the grid and page bindings follow its search results. Paging, refreshing and deleting show a
' circular wait overlay first and then start a controller search; the overlay is hidden only when
' the controller raises Pesquisa_Concluida. A search panel is docked over the screen on first load
' and again from the Buscar button or F11.
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports System.Printing
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Partial Public Class EmailMaintenanceScreen
    Inherits JaltaRioTela_Acoplavel

    Private _Exibindo_Busca As Boolean = False
    ''' <summary>
    ''' Held WithEvents so that the confirmation answer reaches _Dialogo_Remover_Dialogo_Concluido;
    ''' a new dialog replaces it on each delete request.
    ''' </summary>
    Private WithEvents _Dialogo_Remover As S9_Funcoes.Dialogo
    Private WithEvents _Tela_Busca_Emails As Tela_Email_Manutencao_Busca
    Private WithEvents _Controlador As Classe_Emails_Enviados
    ''' <summary>
    ''' Creates the controller on first access; because the constructor reads it, B_Atualizar_Click
    ''' can use _Controlador directly.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Emails_Enviados
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Emails_Enviados
            End If
            Return _Controlador
        End Get
    End Property
    ''' <summary>
    ''' Tracks only one overlay: Insere replaces the reference and Remove clears it, so each insert
    ''' expects one completion event to hide it.
    ''' </summary>
    Private _Espera_Circular_Pesquisa As Espera_Circular
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True
        ' BeginInvoke queues the removal on the screen's dispatcher, so it runs on the UI thread
        ' whichever thread raised the event; once the fade ends, focus moves to the next control.
        Me.Dispatcher.BeginInvoke(Sub() Me.Remove_Espera_Circular_Pesquisa(Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))))
    End Sub
    Public Sub New()
        InitializeComponent()
        ' The XAML bindings Lista and Pagina_Atual resolve against the controller.
        Me.DataContext = Me.Controlador
    End Sub
    Private Sub Tela_Email_Manutencao_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in Case Else, so only the listed keys stop routing and
        ' all others still reach child controls.
        e.Handled = True
        Select Case e.Key
            Case Key.F11
                ' Each shortcut fires only while its button is enabled, so a disabled button also
                ' blocks its key.
                If Me.B_Buscar.IsEnabled = True Then Call Me.B_Buscar_Click()
            Case Key.Escape
                If Me.IsEnabled = True Then Call Me.Botoes_Controle_Tela.Fechar()
            Case Key.F7
                If Me.Botao_Volta_Pagina.IsEnabled = True Then Call Me.Botao_Volta_Pagina_Click()
            Case Key.F8
                If Me.Botao_Avanca_Pagina.IsEnabled = True Then Call Me.Botao_Avanca_Pagina_Click()
            Case Key.F9
                If Me.B_Visualizar_Email.IsEnabled = True Then Call Me.B_Visualizar_Email_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        ' False makes the search panel show a "Voltar" caption instead of its first-load one.
        Call Insere_Tela_Busca_Manutencao_Emails(False)
    End Sub
    Private Sub _Dialogo_Remover_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Remover.Dialogo_Concluido
        ' Only the exact caption "Não" cancels; any other button goes on to delete.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
        ' The selection is copied into a new list before deleting, because the search that follows
        ' repopulates the grid.
        Controlador.Apaga_Selecionados(New List(Of View_Emails_Enviados)(Me.DataGrid_Emails.SelectedItems.Cast(Of View_Emails_Enviados)()))
        Call Insere_Espera_Circular_Pesquisa()
        Controlador.Pesquisar(False)
    End Sub
    Private Sub B_Apagar_Selecionados_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Selecionados.Click
        If Me.DataGrid_Emails.SelectedItems.Count = 0 Then
            Call S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Remover", "Selecione ao menos um e-mail para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Apagar_Selecionados, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' Building the dialog with Sim/Não buttons and "Não" as default; the answer comes back
            ' through Dialogo_Concluido.
            _Dialogo_Remover = New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados o(s) e-mail(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Apagar_Selecionados, False, "", True, False)
        End If
    End Sub
    Private Sub B_Imprimir_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir_Email.Click
        Call Imprimir()
    End Sub
    Private Sub B_Visualizar_Email_Click() Handles B_Visualizar_Email.Click

        ' The Corporate setting is checked before the selection, so without it the user sees the
        ' standard Corporate message even with a valid row selected.
        If Ambiente.Seguranca.Habilita_Corporate = False Then

            Call S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Ver E-mail", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Visualizar_Email, Nothing, "", TextAlignment.Center, False, True, False)

        ElseIf Me.DataGrid_Emails.SelectedItems.Count = 0 Then
            Call S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Ver E-mail", "Selecione um e-mail para ser visualizado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Visualizar_Email, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf Me.DataGrid_Emails.SelectedItems.Count > 1 Then
            Call S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Ver E-mail", "Selecione um e-mail para ser visualizado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Visualizar_Email, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Dim _View_Emails_Enviados As View_Emails_Enviados = Me.DataGrid_Emails.SelectedItem
            ' The viewer receives the row's Ordem and the button, and after its show animation
            ' focus goes to its back button.
            Dim _Tela_Visualizar_Email As New SentEmailView(_View_Emails_Enviados.Ordem, Me.B_Visualizar_Email)
            Call Modulo_Animacoes.Exibir_Tela(_Tela_Visualizar_Email, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Sub() _Tela_Visualizar_Email.Button_Voltar_Visualizar.Focus(), Nothing, True, Nothing)
        End If

    End Sub
    Private Sub Tela_Email_Manutencao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value per instance across calls, so the search panel opens
        ' automatically only the first time Loaded fires.
        Static Executado As Boolean = False
        If Executado = True Then Exit Sub
        Executado = True
        Call Insere_Tela_Busca_Manutencao_Emails(True)
    End Sub
    Private Sub Menu_Opcoes_Email_Click(sender As Object, e As RoutedEventArgs)
        Dim Menu_Clicado As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)
        If Menu_Clicado = "MENU_APAGAR_CRITERIOS" Then
            Dim _Tela_Apagar_Criterios As New Tela_Email_Manutencao_Apagar_Criterios
            ' Tela_Pai gives the criteria screen a reference back to this screen.
            _Tela_Apagar_Criterios.Tela_Pai = Me
            Call Modulo_Animacoes.Exibir_Tela(_Tela_Apagar_Criterios, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Sub() _Tela_Apagar_Criterios.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), Nothing, True, Nothing)
        End If
    End Sub

    Private Sub Botao_Avanca_Pagina_Click() Handles Botao_Avanca_Pagina.Click
        Call Insere_Espera_Circular_Pesquisa()
        Controlador.Proxima_Pagina(False)
    End Sub
    Private Sub Botao_Volta_Pagina_Click() Handles Botao_Volta_Pagina.Click
        Call Insere_Espera_Circular_Pesquisa()
        Controlador.Pagina_Anterior()
    End Sub
    Private Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click
        Call Insere_Espera_Circular_Pesquisa()
        Me._Controlador.Pesquisar(False)
    End Sub
    ''' <summary>
    ''' Does not send anything to a printer here; it sets impresso on the single selected row in
    ''' emails_enviados.
    ''' </summary>
    Private Async Sub Imprimir()
        Dim Conexao_NPGSQL As New S9_Funcoes.Criptografia_Inject_SQL
        Try
            Conexao_NPGSQL.Abre_Conexao_NPGSQL()
            ' empresa_codigo is cast to text so it can be compared with the company code passed as
            ' a string.
            Dim Sql As String = " UPDATE emails_enviados SET impresso = TRUE WHERE empresa_codigo::text = @pempresa and ordem = @pordem"
            Dim Command_NPGSQL = Conexao_NPGSQL.Prepara_Comando_ParamentrosNpgSQL(Sql, Conexao_NPGSQL.Con)
            Command_NPGSQL.Parameters.AddWithValue("@pempresa", CStr(Ambiente.Login.Empresa_Selecionada.Codigo))
            ' The -1 is overwritten with the row's Ordem before the command runs, and the command
            ' runs only when exactly one row is selected.
            Command_NPGSQL.Parameters.AddWithValue("@pordem", -1)
            Dim Selecionados As New List(Of View_Emails_Enviados)(From Item As View_Emails_Enviados In Me.DataGrid_Emails.SelectedItems)
            ' With zero or several rows selected, no update runs and a dialog asks for a single
            ' e-mail.
            If Selecionados.Count = 1 Then
                Command_NPGSQL.Parameters("@pordem").Value = Selecionados(0).Ordem
                Command_NPGSQL.ExecuteNonQuery()
            Else
                Call S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Email", "Selecione um email para ser impresso !", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Imprimir_Email, Nothing, "", TextAlignment.Center, False, True, False)
            End If
        Catch ex As Exception
            ' No connection setting, a server not reached, a table missing: the message says which.
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Email", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Imprimir_Email, Nothing, "", TextAlignment.Center, False, True, False)
        Finally
            ' Runs on every path, including when opening the connection failed.
            Conexao_NPGSQL.Fecha_Conexao_NPgSQL()
        End Try

    End Sub
    Public Sub Insere_Espera_Circular_Pesquisa()
        Me._Espera_Circular_Pesquisa = New Espera_Circular
        ' The overlay is shown over this screen with a 300 ms fade and no completion callback.
        Call Modulo_Animacoes.Exibir_Tela(Me._Espera_Circular_Pesquisa, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub
    ''' <summary>
    ''' The optional callback runs after the 300 ms fade-out, which the completion handler uses to
    ''' move focus.
    ''' </summary>
    Public Sub Remove_Espera_Circular_Pesquisa(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)
        Call Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular_Pesquisa, 300, 0, True, Callback, False, Nothing)
        Me._Espera_Circular_Pesquisa = Nothing
    End Sub
    Private Sub Insere_Tela_Busca_Manutencao_Emails(Primeira_Execucao As Boolean)
        ' A new search panel is built on every call and given this screen, replacing any earlier
        ' reference.
        Me._Tela_Busca_Emails = New Tela_Email_Manutencao_Busca(Me)
        Me._Exibindo_Busca = True
        If Primeira_Execucao = False Then Me._Tela_Busca_Emails.B_Voltar_Email.Content = "Voltar"
        Call Modulo_Animacoes.Exibir_Tela(Me._Tela_Busca_Emails,
                                          Me.Tela_Raiz,
                                          Me.Tela_Em_Si,
                                          True, 300, 0, True,
                                          Sub() Me._Tela_Busca_Emails.Funcionario_Busca.Focus(),
                                          Nothing, True, Nothing)
    End Sub
    Public Sub Remove_Tela_Busca_Manutencao_Emails()
        Me._Exibindo_Busca = False
        ' Clears the showing flag before the fade; once hidden, focus returns to the Buscar button
        ' so F11 or Enter can reopen the search.
        Call Modulo_Animacoes.Ocultar_Tela(Me._Tela_Busca_Emails, 300, 0, True, Sub() Me.B_Buscar.Focus(), False, Nothing)
    End Sub
End Class

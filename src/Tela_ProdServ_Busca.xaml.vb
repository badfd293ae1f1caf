' Lets the user search Prod_Serv records in a paged list and, when not running via internet, shows
' a recent-access list as well. Every search or page change goes through Busca_Dados, which adds a
' spinner to Grid_Busca and starts _Bg_Busca from the spinner's animation callback; the worker
' calls Pesquisar, Proxima_Pagina or Pagina_Anterior on the shared Classe_ProdServ controller.
' Fim_Busca then refreshes the page label and buttons, removes the spinner, disposes the worker
' and shows either the error or the empty-result panel. The new button and double-clicks lay the
' single Tela_ProdServ editor over Tela_Raiz, and Remove_Novo_ProdServ takes it off again.
Option Explicit On
Option Infer Off

Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports System.ComponentModel
Imports System.Windows
Imports S9_Funcoes
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports Xceed.Wpf.DataGrid
Imports JaltaRio_Funcoes

Public Class Tela_ProdServ_Busca
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Shared between this list and _Tela_Produtos, so the editor works on the same controller
    ''' whose pages the list shows.
    ''' </summary>
    Private WithEvents _Controlador_Produtos As Classe_ProdServ
    ''' <summary>
    ''' Backdrop added under the editor overlay; it is set to Nothing after each close, so every
    ''' opening builds a new one.
    ''' </summary>
    Private WithEvents _Espera_Cinza As Espera_Cinza
    Private WithEvents _Tela_Produtos As Tela_ProdServ
    Private WithEvents _Ultimos_Acessos As Classe_Ultimos_Acessos
    Private WithEvents _Espera_Ultimos As Espera_Circular
    ''' <summary>
    ''' Runs once per screen instance: its completion handler disposes it and sets it to Nothing,
    ''' and nothing recreates it.
    ''' </summary>
    Private WithEvents _BG_Busca_Ultimos As BackgroundWorker
    ''' <summary>
    ''' Non-Nothing from the moment a search is requested until its fade-out callback removes it,
    ''' which is what lets Busca_Dados refuse overlapping requests.
    ''' </summary>
    Private WithEvents _Espera_Busca As Espera_Circular
    ''' <summary>
    ''' Created on demand and disposed after every search, so each request gets a new worker.
    ''' </summary>
    Private WithEvents _Bg_Busca As BackgroundWorker
    ''' <summary>
    ''' One instance reused for every empty result: it is added to Grid_Busca after an empty search
    ''' and removed when the next one starts.
    ''' </summary>
    Private _Tela_Sem_Registro As New Tela_Sem_Registro
    ''' <summary>
    ''' Set while an edit is being opened and cleared when the editor has finished fading in, so a
    ''' second double-click in that window is ignored.
    ''' </summary>
    Private _Editando As Boolean = False
    ''' <summary>
    ''' Written by Registra_Erro_Busca and read only inside the fade-out callback of Fim_Busca.
    ''' </summary>
    Private _Erro_Busca As Exception

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _Controlador_Produtos = New S9_Classes.Classe_ProdServ
        ' Page size used by the controller's Pesquisar and paging calls.
        Me._Controlador_Produtos.Qtde_Por_Pagina = 20
        ' XAML bindings on this screen resolve against the controller, including the result list.
        DataContext = _Controlador_Produtos
        ' The product editor opened by the new button and by a double-click works on this list's controller.
        _Tela_Produtos = New Tela_ProdServ With {.Controlador_Produtos = _Controlador_Produtos}

        ' The recent-access list and its loading spinner are only set up in this branch; otherwise
        ' _Ultimos_Acessos stays Nothing, and Chama_Produto checks for that before recording an
        ' access.
        If Ambiente.Sistema.Instancia.Rodando_Via_Internet = False Then
            If _Espera_Ultimos Is Nothing Then
                _Espera_Ultimos = New Espera_Circular
                _Espera_Ultimos.Opacity = 0
            End If
            Grid_Ultimas_Buscas.Children.Add(_Espera_Ultimos)

            ' The list is scoped by connection, ArqID path, current filial order, current user
            ' order and the "Produtos Busca" key.
            _Ultimos_Acessos = New Classe_Ultimos_Acessos(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9,
                                                          S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID,
                                                          Ambiente.Filial_Atual.Instancia.Ordem,
                                                          Ambiente.Usuario_Atual.Instancia.Ordem,
                                                          "Produtos Busca")

            Lista_Ultimas_Buscas.DataContext = _Ultimos_Acessos

            _BG_Busca_Ultimos = New BackgroundWorker
            _BG_Busca_Ultimos.WorkerSupportsCancellation = True
            ' The worker is started from the animation callback, so loading begins only after the
            ' spinner has been put in place.
            Opacidade.Animar_Opacidade(_Espera_Ultimos, -1, 1, 100, 0, New Opacidade_CallBack(
                                       Sub()
                                           _BG_Busca_Ultimos.RunWorkerAsync()
                                       End Sub), True)
        End If
        L_Num_Pagina.Opacity = 1
        Muitos_Resultados.Opacity = 0
    End Sub

    ''' <summary>
    ''' Fades the recent-list spinner out, then removes it and releases the worker; both fields end
    ''' as Nothing.
    ''' </summary>
    Private Sub Busca_Ultimos_Fim() Handles _BG_Busca_Ultimos.RunWorkerCompleted
        Opacidade.Animar_Opacidade(_Espera_Ultimos, 1, 0, 200, 0, New Opacidade_CallBack(
                                   Sub()
                                       Me.Grid_Ultimas_Buscas.Children.Remove(_Espera_Ultimos)
                                       _Espera_Ultimos = Nothing
                                       _BG_Busca_Ultimos.CancelAsync()
                                       _BG_Busca_Ultimos.Dispose()
                                       _BG_Busca_Ultimos = Nothing
                                   End Sub), True)
    End Sub

    Private Sub _BG_Busca_Ultimos_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _BG_Busca_Ultimos.DoWork
    End Sub

    ''' <summary>
    ''' Makes the paging controls visible and runs a new text search, then hides the many-results
    ''' hint whenever it shows at all.
    ''' </summary>
    Private Sub Buscar_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Buscar.Clicou_Lupa
        Me.Stack_Paginas.Visibility = Windows.Visibility.Visible
        Me.Busca_Dados(Buscar.Text, False, False)

        If Muitos_Resultados.Opacity > 0 Then
            Opacidade.Animar_Opacidade(Muitos_Resultados, -1, 0, 100, 0, Nothing, True)
        End If
    End Sub

    ''' <summary>
    ''' Packs the arguments into a dictionary because RunWorkerAsync takes a single object; DoWork
    ''' unpacks the same three keys.
    ''' </summary>
    Private Sub Busca_Dados(ByVal Texto_Buscar As String, Optional Proxima As Boolean = False, Optional Anterior As Boolean = False)
        If _Bg_Busca Is Nothing Then
            _Bg_Busca = New BackgroundWorker
            _Bg_Busca.WorkerSupportsCancellation = True
        End If

        ' Either guard drops the call: a running worker, or a spinner left from a request whose
        ' fade-out has not yet finished.
        If _Bg_Busca.IsBusy Then Exit Sub
        If _Espera_Busca IsNot Nothing Then Exit Sub

        ' Clears the empty-result panel from the previous search before the new spinner is added.
        If _Tela_Sem_Registro.Parent IsNot Nothing Then Me.Grid_Busca.Children.Remove(_Tela_Sem_Registro)

        If _Espera_Busca Is Nothing Then
            _Espera_Busca = New Espera_Circular
            _Espera_Busca.Opacity = 0
        End If

        Grid_Busca.Children.Add(_Espera_Busca)

        Dim _Parametros As New Dictionary(Of String, Object)
        _Parametros.Add("Texto_Buscar", Texto_Buscar)
        _Parametros.Add("Proxima", Proxima)
        _Parametros.Add("Anterior", Anterior)

        ' The worker starts in the fade-in callback, so the spinner is already in Grid_Busca when
        ' the controller call begins.
        Opacidade.Animar_Opacidade(_Espera_Busca, -1, 1, 100, 0, New Opacidade_CallBack(
                         Sub()
                             _Bg_Busca.RunWorkerAsync(_Parametros)
                         End Sub), True)
        Me.L_Resultado_Busca_Texto.Text = Texto_Buscar
    End Sub

    Private Sub _Bg_Busca_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _Bg_Busca.DoWork
        ' Proxima is tested first, so with both flags True only the next page is loaded; the text
        ' is used only when both flags are False.
        Dim _Parametros As Dictionary(Of String, Object) = CType(e.Argument, Dictionary(Of String, Object))

        If _Parametros("Proxima") = True Then
            _Controlador_Produtos.Proxima_Pagina(False)
            Exit Sub
        End If

        If _Parametros("Anterior") = True Then
            _Controlador_Produtos.Pagina_Anterior()
            Exit Sub
        End If

        _Controlador_Produtos.Pesquisar(CStr(_Parametros("Texto_Buscar")))
    End Sub

    ''' <summary>
    ''' A second RunWorkerCompleted handler that stores e.Error (Nothing on success) for Fim_Busca.
    ''' </summary>
    Private Sub Registra_Erro_Busca(sender As Object, e As RunWorkerCompletedEventArgs) Handles _Bg_Busca.RunWorkerCompleted
        _Erro_Busca = e.Error
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the worker finishes. For example, page 1 that is also the last
    ''' page disables both buttons, while page 2 of several enables both.
    ''' </summary>
    Private Sub Fim_Busca() Handles _Bg_Busca.RunWorkerCompleted
        'Vai atualizar as informacoes de paginacao
        Me.L_Num_Pagina.Text = "Página " & _Controlador_Produtos.Pagina_Atual

        If _Controlador_Produtos.Pagina_Atual = 1 Then
            Me.Botao_Volta_Pagina.IsEnabled = False
        Else
            Me.Botao_Volta_Pagina.IsEnabled = True
        End If

        If _Controlador_Produtos.Ultima_Pagina Then
            Me.Botao_Avanca_Pagina.IsEnabled = False
        Else
            Me.Botao_Avanca_Pagina.IsEnabled = True
        End If

        ' The error check and the empty-list check run inside the fade-out callback, after the
        ' spinner is removed and the worker disposed; an error takes precedence, so the empty
        ' panel is not added then.
        Opacidade.Animar_Opacidade(_Espera_Busca, -1, 0, 100, 0,
                         New Opacidade_CallBack(
                            Sub()
                                Me.Grid_Busca.Children.Remove(_Espera_Busca)
                                _Espera_Busca = Nothing

                                _Bg_Busca.CancelAsync()
                                _Bg_Busca.Dispose()
                                _Bg_Busca = Nothing

                                If _Erro_Busca IsNot Nothing Then
                                    MessageBox.Show(_Erro_Busca.Message)
                                ElseIf _Controlador_Produtos.Lista_Tem_Registros = False Then
                                    Me.Grid_Busca.Children.Add(_Tela_Sem_Registro)
                                End If
                            End Sub), True)
    End Sub

    ''' <summary>
    ''' Ensures a worker exists so IsBusy can be read, and ignores the click while a search is
    ''' running; Busca_Dados recreates the worker only when it is Nothing.
    ''' </summary>
    Private Sub Botao_Volta_Pagina_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Botao_Volta_Pagina.Click
        If _Bg_Busca Is Nothing Then
            _Bg_Busca = New BackgroundWorker
            _Bg_Busca.WorkerSupportsCancellation = True
        End If

        If _Bg_Busca.IsBusy Then Exit Sub

        Busca_Dados("", False, True)

        'Tenta ocultar o botao muitos resultados no caso de estar
        'pagina por exemplo 2 e retrocede para a primeira
        If _Controlador_Produtos.Pagina_Atual <= 3 AndAlso Muitos_Resultados.Opacity = 1 Then
            Opacidade.Animar_Opacidade(Muitos_Resultados, -1, 0, 100, 0, Nothing, True)
        End If
    End Sub

    Private Sub Botao_Avanca_Pagina_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Botao_Avanca_Pagina.Click
        If _Bg_Busca Is Nothing Then
            _Bg_Busca = New BackgroundWorker
            _Bg_Busca.WorkerSupportsCancellation = True
        End If

        If _Bg_Busca.IsBusy Then Exit Sub

        Busca_Dados("", True, False)

        'Caso tenha mais paginas ele exibe o botao do muitos resultados
        'para que o usuario possa pesquisar por nome ou outro dado
        If _Controlador_Produtos.Pagina_Atual >= 2 AndAlso Muitos_Resultados.Opacity = 0 Then
            Opacidade.Animar_Opacidade(Muitos_Resultados, -1, 1, 100, 0, Nothing, True)
        End If
    End Sub


    ''' <summary>
    ''' Asks the controller for a new line, then overlays the editor: the list is disabled, and the
    ''' backdrop is added before the editor so the editor is drawn on top of it.
    ''' </summary>
    Private Sub B_Novo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Novo.Click
        _Controlador_Produtos.Nova_Linha(False)
        Me._Tela_Produtos.Opacity = 0
        Me.Tela_Em_Si.IsEnabled = False

        If _Espera_Cinza Is Nothing Then
            _Espera_Cinza = New Espera_Cinza
            _Espera_Cinza.Opacity = 0
        End If

        Tela_Raiz.Children.Add(_Espera_Cinza)
        Tela_Raiz.Children.Add(_Tela_Produtos)

        ' Turns off the FractionalStockScreen items in the editor's slider menu for the new
        ' record.
        _Tela_Produtos.Slider_Menu.Habilita_Desabilita_Items(Of FractionalStockScreen)(False, Nothing)

        Opacidade.Animar_Opacidade(_Espera_Cinza, -1, 1, 200, 0, Nothing, True)
        Opacidade.Animar_Opacidade(_Tela_Produtos, -1, 1, 200, 0, Nothing, True)
    End Sub

    Private Sub B_Fechar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Fechar.Click
        Fechar(False)
    End Sub

    Private Sub B_Minimizar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Minimizar.Click
        Minimizar()
    End Sub

    Private Sub B_Destacar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Destacar.Click
        Acoplar_Desacoplar()
    End Sub

    Private Sub Lista_Ultimas_Buscas_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles Lista_Ultimas_Buscas.MouseDoubleClick
        ' A double-click with no selection does nothing; otherwise SelectedValue is converted with
        ' CLng and passed on as the order.
        If IsNothing(Lista_Ultimas_Buscas.SelectedItem) Then Exit Sub

        Chama_Produto(CLng(Lista_Ultimas_Buscas.SelectedValue))
    End Sub

    Private Sub Lista_Busca_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles Lista_Busca.MouseDoubleClick
        ' Only proceeds when the helper reports that the click landed on a list item.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = False Then Exit Sub

        Edita_Produto()
    End Sub

    ''' <summary>
    ''' Takes the order from the selected Prod_Serv; with no selection it clears the flag at once,
    ''' since Chama_Produto, which would clear it, is not reached.
    ''' </summary>
    Private Sub Edita_Produto()
        If _Editando Then Exit Sub

        _Editando = True

        Dim _ProdServ As Prod_Serv = CType(Lista_Busca.SelectedValue, Prod_Serv)

        If _ProdServ Is Nothing Then
            _Editando = False
            Exit Sub
        End If

        Chama_Produto(_ProdServ.Ordem)
    End Sub

    ''' <summary>
    ''' Builds the same overlay as the new button. After the editor has faded in, the callback
    ''' records the access (only when _Ultimos_Acessos exists and the screen is not running via
    ''' internet) and releases _Editando.
    ''' </summary>
    Private Sub Chama_Produto(ByVal Ordem As Long)
        If _Espera_Cinza Is Nothing Then
            _Espera_Cinza = New Espera_Cinza
            _Espera_Cinza.Opacity = 0
        End If

        _Tela_Produtos.Opacity = 0
        Me.Tela_Em_Si.IsEnabled = False
        Me.Tela_Raiz.Children.Add(_Espera_Cinza)
        Me.Tela_Raiz.Children.Add(_Tela_Produtos)

        Opacidade.Animar_Opacidade(_Espera_Cinza, -1, 1, 200, 0, Nothing, True)
        Opacidade.Animar_Opacidade(_Tela_Produtos, -1, 1, 200, 0, New Opacidade_CallBack(
                         Sub()
                             If _Ultimos_Acessos IsNot Nothing Then
                                 If Ambiente.Sistema.Instancia.Rodando_Via_Internet = False Then
                                     _Ultimos_Acessos.Grava_Acesso(Ordem, "")
                                 End If
                             End If

                             _Editando = False
                         End Sub), True)
    End Sub

    ''' <summary>
    ''' Public reverse of the overlay: fades both layers out, then re-enables the screen, removes
    ''' editor and backdrop, drops the backdrop instance and returns focus to the result list.
    ''' </summary>
    Public Sub Remove_Novo_ProdServ()
        Opacidade.Animar_Opacidade(_Espera_Cinza, -1, 0, 300, 0, Nothing, True)
        Opacidade.Animar_Opacidade(_Tela_Produtos, -1, 0, 300, 0,
                         New Opacidade_CallBack(Sub()
                                                    Me.Tela_Em_Si.IsEnabled = True
                                                    Me.Tela_Raiz.Children.Remove(_Tela_Produtos)
                                                    Me.Tela_Raiz.Children.Remove(_Espera_Cinza)
                                                    _Espera_Cinza = Nothing

                                                    Lista_Busca.Focus()
                                                End Sub), True)
    End Sub

    ''' <summary>
    ''' Looks the template up by resource key, so FindResource throws if Nome is not defined; the
    ''' list is then faded in from opacity 0 to 1.
    ''' </summary>
    Private Sub Troca_Template(ByVal Nome As String)
        Dim template As DataTemplate = CType(Me.FindResource(Nome), DataTemplate)
        Me.Lista_Busca.ItemTemplate = template
        Opacidade.Animar_Opacidade(Lista_Busca, 0, 1, 150, 0, Nothing, True)
    End Sub

    Private Sub Template_Medio_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Template_Medio.Click
        Troca_Template("Medio")
    End Sub

    Private Sub Template_Completo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Template_Completo.Click
        Troca_Template("Completo")
    End Sub

    Private Sub Template_Simples_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Template_Simples.Click
        Troca_Template("Simples")
    End Sub

    ''' <summary>
    ''' F3 moves focus to the search box; marking the event handled stops it from being routed any
    ''' further.
    ''' </summary>
    Private Sub Tela_ProdServ_Busca_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Input.Key.F3 Then
            e.Handled = True

            Buscar.Focus()
        End If
    End Sub

    Private Sub Buscar_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Buscar.TextChanged

    End Sub
End Class

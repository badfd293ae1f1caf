' Provides a dockable search screen for branches (filiais) that runs each search or page change on
' a BackgroundWorker through a shared Classe_Filial controller. Busca_Dados packs the request,
' Busca calls the controller off the UI thread, and Fim_Busca rebinds the result list and paging
' controls. Double-clicking a result either raises Achou_Filial or overlays a grey wait layer and
' then one reused Tela_Parametros_Filial on Tela_Raiz. Remove_Nova_Operacao and
' Terminou_Tirar_Novo_Tela undo that overlay.
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports System.ComponentModel
Imports S9_Classe_Dados
Imports S9_Recursos
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Parametros_Filial_Busca
    Inherits JaltaRioTela_Acoplavel

    'Janela_Espera para as Buscas e Lista Espera para carregar a Filial selecionada.
    Private _Espera_Busca As Espera_Circular
    ''' <summary>
    ''' A single grey layer is shared by the new and edit overlays, so it must be removed from
    ''' Tela_Raiz before it can be added again.
    ''' </summary>
    Private _Espera_Cinza As New Espera_Cinza
    ''' <summary>
    ''' Keeps the code of the branch picked in Chama_Filial when the screen is not in search-only
    ''' mode.
    ''' </summary>
    Private _Codigo As Integer
    'Controlador da bolha
    Private WithEvents _Controlador_Filial As Classe_Filial
    'Janela de cadastro
    Private _Tela_Filiais As Tela_Parametros_Filial

    '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private WithEvents _BG_Busca As New BackgroundWorker
    'Saber se somente busca ou se chama a filial
    Private _Somente_Busca As Boolean
    '--------------------------------------------------------------------------------------------------------------------------------
    'Evento achou uma filial
    Public Event Achou_Filial(Filial As Integer)
    Public Event Cancelou_Busca()
    '--------------------------------------------------------------------------------------------------------------------------------
    Private Sub Buscar_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Buscar.Clicou_Lupa
        Busca_Dados(Buscar.Text)
        ' Fades Muitos_Resultados out over 100 ms, but only if it is currently visible.
        If Muitos_Resultados.Opacity > 0 Then
            Opacidade.Animar_Opacidade(Muitos_Resultados, 1, 0, 100)
        End If
    End Sub
    ''' <summary>
    ''' When Proxima or Anterior is set, the controller pages instead of searching, and the text
    ''' only updates the result label.
    ''' </summary>
    Public Sub Busca_Dados(Texto_Buscar As String, Optional Proxima As Boolean = False, Optional Anterior As Boolean = False)
        ' A new search is ignored while the worker is still running.
        If _BG_Busca.IsBusy Then
            Exit Sub
        End If

        ' A search is also ignored while the previous wait indicator is still attached, since
        ' Fim_Busca removes it only after its fade-out ends.
        If Not IsNothing(_Espera_Busca) Then
            If _Espera_Busca.Parent IsNot Nothing Then
                Exit Sub
            End If
        End If

        _Espera_Busca = New Espera_Circular
        _Espera_Busca.Opacity = 1

        Grid_Busca.Children.Add(_Espera_Busca)

        ' DoWork receives only e.Argument, so all three values travel in this dictionary.
        Dim Dados As New Dictionary(Of String, Object)
        Dados.Add("Texto_Buscar", Texto_Buscar)
        Dados.Add("Proxima", Proxima)
        Dados.Add("Anterior", Anterior)


        _BG_Busca.RunWorkerAsync(Dados)

        L_Resultado_Busca_Texto.Text = Texto_Buscar
    End Sub
    ''' <summary>
    ''' Runs on the worker thread, so it only drives the controller and must not touch UI elements.
    ''' </summary>
    Public Sub Busca(sender As Object, e As DoWorkEventArgs) Handles _BG_Busca.DoWork
        Dim Dados As Dictionary(Of String, Object) = e.Argument

        ' Proxima is checked first, so a request with both flags set goes to the next page.
        If Dados("Proxima") = True Then
            _Controlador_Filial.Proxima_Pagina()

        ElseIf Dados("Anterior") = True Then
            _Controlador_Filial.Pagina_Anterior()

        Else
            _Controlador_Filial.Pesquisar(Dados("Texto_Buscar"))

        End If
    End Sub
    Public Sub Fim_Busca(sender As Object, e As RunWorkerCompletedEventArgs) Handles _BG_Busca.RunWorkerCompleted
        ' On failure the indicator is removed at once without a fade, and the list and paging
        ' controls keep their previous state.
        If e.Error IsNot Nothing Then
            Grid_Busca.Children.Remove(_Espera_Busca)
            _Espera_Busca = Nothing
            MessageBox.Show("Não foi possível realizar a busca." & vbCrLf & e.Error.Message)
            Exit Sub
        End If

        ' Clearing the context first forces the list to rebind even when the controller returns
        ' the same Lista instance.
        Lista_Busca.DataContext = Nothing
        Lista_Busca.DataContext = _Controlador_Filial.Lista
        'Exibe os controles de página

        Stack_Pagina.Visibility = Windows.Visibility.Visible
        'Exibe o número da página
        L_Num_Pagina.Text = "Página " & _Controlador_Filial.Pagina_Atual
        'Desabilita o botão voltar página se já estiver na primeira página
        If _Controlador_Filial.Pagina_Atual = 1 Then
            Botao_Volta_Pagina.IsEnabled = False
        Else
            Botao_Volta_Pagina.IsEnabled = True
        End If
        'Desabilita o botão avançar página se for a última página
        If _Controlador_Filial.Ultima_Pagina = True Then
            Botao_Avanca_Pagina.IsEnabled = False
        Else
            Botao_Avanca_Pagina.IsEnabled = True
        End If

        ' After a 150 ms fade, the callback detaches the indicator and clears the field, which
        ' reopens the guard in Busca_Dados.
        Opacidade.Animar_Opacidade(_Espera_Busca, 1, 0, 150, , Sub()
                                                                     Grid_Busca.Children.Remove(_Espera_Busca)
                                                                     _Espera_Busca = Nothing
                                                                 End Sub)
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador_Filial = New Classe_Filial
        ' Each page holds 20 branches, which the paging buttons rely on.
        _Controlador_Filial.Qtde_Por_Pagina = 20
        ' Bindings on this screen resolve against the controller.
        Me.DataContext = _Controlador_Filial
        ' A single registration screen is created once and reused for both new and edit.
        _Tela_Filiais = New Tela_Parametros_Filial
    End Sub

    Private Sub B_Fechar_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar.Click
        MyBase.Fechar()
    End Sub

    Private Sub B_Minimizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Minimizar.Click
        MyBase.Minimizar()
    End Sub

    Private Sub B_Destacar_Click(sender As Object, e As RoutedEventArgs) Handles B_Destacar.Click
        MyBase.Desacoplar()
    End Sub

    Private Sub B_Novo_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo.Click
        _Tela_Filiais.Opacity = 0
        ' Disables the search area so it cannot be used while the registration overlay is open.
        Tela_Em_Si.IsEnabled = False
        Tela_Raiz.Children.Add(_Espera_Cinza)
        Tela_Raiz.Children.Add(_Tela_Filiais)
        Opacidade.Animar_Opacidade(_Tela_Filiais, 0, 1, 300, 50, AddressOf Terminou_Colocar_Novo_Tela)
    End Sub

    Public Sub Terminou_Colocar_Novo_Tela()
        _Tela_Filiais.Opacity = 1
    End Sub

    ''' <summary>
    ''' Re-enables the search area and fades the overlay and grey layer out. Both are detached only
    ''' after the screen's fade ends.
    ''' </summary>
    Public Sub Remove_Nova_Operacao()

        Tela_Em_Si.IsEnabled = True
        Opacidade.Animar_Opacidade(_Tela_Filiais, 1, 0, 300, , AddressOf Terminou_Tirar_Novo_Tela)
        Opacidade.Animar_Opacidade(_Espera_Cinza, 1, 0, 300)
    End Sub

    Public Sub Terminou_Tirar_Novo_Tela()
        Tela_Raiz.Children.Remove(_Tela_Filiais)
        Tela_Raiz.Children.Remove(_Espera_Cinza)
        ' Returns keyboard focus to the result list once the overlay is gone.
        Lista_Busca.Focus()
    End Sub

    Private Sub Lista_Busca_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Busca.MouseDoubleClick
        ' Double clicks are acted on only when the helper reports that they landed on a list item.
        If Not Verifica_Se_Clicou_ListBoxItem(e) Then
            Exit Sub
        End If


        Edita_Filial()
    End Sub
    Private Sub Edita_Filial()
        Dim Filial As Filiais

        Filial = Lista_Busca.SelectedValue

        ' Nothing happens if no row is selected.
        If Filial Is Nothing Then Exit Sub

        Chama_Filial(Filial.Codigo)

    End Sub
    Private Sub Chama_Filial(Filial As Integer)
        ' In search-only mode the host receives the code through Achou_Filial instead of the
        ' registration screen opening.
        If _Somente_Busca Then
            RaiseEvent Achou_Filial(Filial)
        Else
            _Codigo = Filial

            'Aparece a espera cinza
            _Espera_Cinza.Opacity = 0
            Tela_Raiz.Children.Add(_Espera_Cinza)
            ' The grey layer fades in over 50 ms before Continua_Chamando_Filial adds the
            ' registration screen, so the screen sits above the grey layer.
            Opacidade.Animar_Opacidade(_Espera_Cinza, 0, 1, 50, , AddressOf Continua_Chamando_Filial)
        End If
    End Sub
    Public Sub Continua_Chamando_Filial()
        _Tela_Filiais.Opacity = 0
        Tela_Em_Si.IsEnabled = False
        Tela_Raiz.Children.Add(_Tela_Filiais)
        Opacidade.Animar_Opacidade(_Tela_Filiais, 0, 1, 150, , AddressOf Terminou_Colocar_Novo_Tela)
    End Sub
End Class

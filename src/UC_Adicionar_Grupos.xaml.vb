' A WPF user control for choosing employee groups: one list shows search results and a second list
' shows the groups already added. A controller built from the incoming selection holds both lists
' and is bound as the DataContext. Each include or remove first shows a circular wait overlay over
' the content grid, passing the real change to Exibir_Tela as its callback, and hides the overlay
' afterwards. Closing raises Antes_Fechar with the added-groups list, so the host can read the
' result and choose a control to focus once this screen is hidden.
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Adicionar_Grupos

    Private ReadOnly _Controlador As S9_Classes.Classe_Adicionar_Grupos
    ''' <summary>
    ''' Passed ByRef, so a handler may replace the args object or set it to Nothing, which is why
    ''' Voltar checks it before use.
    ''' </summary>
    Public Event Antes_Fechar(ByRef e As Adicionar_Grupos_EventArgs)

    Private ReadOnly _Espera_Grupos As New S9_Funcoes.Espera_Circular
    ''' <summary>
    ''' This overlay also acts as a busy flag. While it has a Parent, include and remove exit early,
    ''' so a fast second double click cannot start another change.
    ''' </summary>
    Private ReadOnly _Espera_Adicionados As New S9_Funcoes.Espera_Circular

    Public Sub New(ByVal Container As Grid, ByVal Container_Desabilitar As Grid, ByVal Grupos_Selecionados As ObjectModel.ObservableCollection(Of S9_Classe_Dados.Grupos_Funcionarios_Detalhe))
        MyBase.New()
        ' Esta chamada é requerida pelo Windows Form Designer.
        InitializeComponent()
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar)

        _Controlador = New S9_Classes.Classe_Adicionar_Grupos(Grupos_Selecionados)

        ' Runs an empty-text search so the results list is filled as soon as the screen opens.
        Pesquisar_Grupos("")
        Me.DataContext = _Controlador
    End Sub


#Region " Controles da tela "

    Private Sub TextBox_Buscar_Clicou_Lupa() Handles TextBox_Buscar.Clicou_Lupa
        Pesquisar_Grupos(TextBox_Buscar.Text)
    End Sub

    ''' <summary>
    ''' Toggling any of the Ativo options restarts the search box's Reseta_7_Segundos countdown.
    ''' </summary>
    Private Sub Reseta_7_Segundos() Handles Ativo_Ativo.Unchecked, Ativo_Ativo.Checked, Ativo_Inativo.Unchecked, Ativo_Inativo.Checked, Ativo_Todos.Unchecked, Ativo_Todos.Checked
        TextBox_Buscar.Reseta_7_Segundos()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar_Grupos.Click
        ' This is a re-entry guard. The button stays disabled until the hide callback in Voltar
        ' enables it again, so Escape or repeated clicks cannot close the screen twice.
        If B_Voltar_Grupos.IsEnabled = False Then Exit Sub
        B_Voltar_Grupos.IsEnabled = False
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Adicionados, Grid_Conteudo, Grid_Conteudo_Desabilitar, False, 100, 0, True, AddressOf Voltar)
    End Sub

    Public Sub Voltar()
        ' The args carry the controller's added-groups list; a handler may also set Objeto_Foco.
        Dim _Args_Evento As Adicionar_Grupos_EventArgs = New Adicionar_Grupos_EventArgs(_Controlador.Lista_Grupos_Adicionados)
        RaiseEvent Antes_Fechar(_Args_Evento)

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 100, 0, True, Sub()
                                                                     B_Voltar_Grupos.IsEnabled = True
                                                                     ' Focus is set only after the hide finishes. The
                                                                     ' Nothing checks cover a handler that cleared or
                                                                     ' replaced the args.
                                                                     If _Args_Evento IsNot Nothing AndAlso _Args_Evento.Objeto_Foco IsNot Nothing Then _Args_Evento.Objeto_Foco.Focus()
                                                                 End Sub)
    End Sub

    Private Sub B_Incluir_Lista_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Incluir_Lista.Click
        Incluir_Lista()
    End Sub

    Private Sub B_Remover_Lista_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Remover_Lista.Click
        Remover_Lista()
    End Sub

    Private Sub B_Remover_Todos_Lista_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Remover_Todos_Lista.Click
        Remover_Lista(True)
    End Sub

    Private Sub ListBox_Grupos_MouseDoubleClickEvent(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListBox_Grupos.MouseDoubleClick
        ' The double click only acts when the helper reports that an item was clicked; a click on
        ' empty list space does nothing.
        If S9_Funcoes.Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = True Then
            Incluir_Lista()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub ListBox_Ja_Adicionados_MouseDoubleClickEvent(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListBox_Ja_Adicionados.MouseDoubleClick
        If S9_Funcoes.Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = True Then
            Remover_Lista()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub UC_Adicionar_Grupos_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled first and Case Else clears the flag again, so only F3 and
        ' Escape stop here and every other key reaches the main window.
        e.Handled = True
        Select Case e.Key
            Case Key.F3
                If TextBox_Buscar.IsEnabled = True Then TextBox_Buscar.Focus()
            Case Key.Escape
                If B_Voltar_Grupos.IsEnabled = True Then B_Voltar_Click()
            Case Else
                e.Handled = False 'Deixando de Lado para o Windows Pricipal
        End Select
    End Sub

    Private Sub B_Gravar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Gravar.Click
        Try
            _Controlador.Controlador_Filtro.Gravar_Lista()
        Catch ex As Exception
            ' A failed save does not propagate; its message is shown in a medium-size dialog
            ' instead.
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", "Houve o erro abaixo ao tentar gravar os filtros da tela de busca." & vbNewLine & vbNewLine & ex.Message, , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, , Me.B_Gravar)
        End Try
    End Sub

    Private Sub B_Limpar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Limpar.Click
        _Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub

    Private Sub Pesquisar_Grupos(ByVal Texto As String)
        _Controlador.Pesquisar_Grupos(Texto)
    End Sub

    Private Sub Incluir_Lista()
        If ListBox_Grupos.SelectedItems.Count <= 0 Then Exit Sub
        If _Espera_Adicionados.Parent IsNot Nothing Then Exit Sub
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Adicionados, Grid_Conteudo, Grid_Conteudo_Desabilitar, False, 100, 0, True, AddressOf Incluir_Lista_1)
    End Sub
    Private Sub Incluir_Lista_1()
        ' Copies SelectedItems into a new collection, so the controller works on a fixed set
        ' rather than the live selection it may change.
        Dim Lista_Grupos_Selecionados As New ObjectModel.ObservableCollection(Of S9_Classe_Dados.Grupos_Funcionarios_Detalhe)(ListBox_Grupos.SelectedItems.Cast(Of S9_Classe_Dados.Grupos_Funcionarios_Detalhe)())
        _Controlador.Incluir_Lista(Lista_Grupos_Selecionados)

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Adicionados, 100, 0, True)
    End Sub

    Private Sub Remover_Lista(Optional ByVal Todos As Boolean = False)
        If ListBox_Ja_Adicionados.Items.Count <= 0 Then Exit Sub
        ' Remove-all skips the selection check but still requires a non-empty list.
        If Todos = False AndAlso ListBox_Ja_Adicionados.SelectedItems.Count <= 0 Then Exit Sub
        If _Espera_Adicionados.Parent IsNot Nothing Then Exit Sub
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Adicionados, Grid_Conteudo, Grid_Conteudo_Desabilitar, False, 100, 0, True, Sub() Remover_Lista_1(Todos))
    End Sub

    Private Sub Remover_Lista_1(ByVal Todos As Boolean)
        If Todos = True Then
            _Controlador.Remover_Lista(True)
        Else
            Dim Lista_Grupos_Selecionados As New ObjectModel.ObservableCollection(Of S9_Classe_Dados.Grupos_Funcionarios_Detalhe)(ListBox_Ja_Adicionados.SelectedItems.Cast(Of S9_Classe_Dados.Grupos_Funcionarios_Detalhe)())
            _Controlador.Remover_Lista(False, Lista_Grupos_Selecionados)
        End If

        ' New include or remove actions stay blocked until the overlay no longer has a Parent.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Adicionados, 100, 0, True)
    End Sub


#End Region

End Class

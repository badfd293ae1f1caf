' Search screen for outgoing sale movements, built on the generic simple-search base with three
' result templates. The two list templates lay out ListBox_Busca as a wrap panel or a stack panel.
' The third template shows a data grid loaded from a resource dictionary instead of the list. The
' grid's visibility is set on Loaded and again on each template change, so both paths must agree
' on which of the two controls is shown. Double click, Enter and the base selection all hand the
' grid's selected rows to Selecionar. Grid selection changes are re-raised on the list box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados

Public Class Tela_Busca_Movimento_Saida

    Inherits Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)

#Region "Variaveis"
    ''' <summary>
    ''' Nothing until the Loaded handler fills it from the resource dictionary, and it stays Nothing
    ''' if the dictionary holds no JaltaRioDataGrid; every handler below checks for that.
    ''' </summary>
    Public WithEvents DataGrid_Busca As JaltaRioDataGrid
#End Region

    ''' <summary>
    ''' The search of the sale movements: the filter panel given, the header filters of the sale and,
    ''' with Exibir_Grade_Prod_Serv, the products of the movement found beside the result.
    ''' </summary>
    Public Sub New(Titulo As String, UserControl_Filtro As UserControl, Exibir_Grade_Prod_Serv As Boolean, Controlador As Classe_Movimento_Saida_Tela_Saida, Nome_Tela As String)
        ' Of the three template names, only "Busca_Completa_Movimento_Datagrid" swaps the list for
        ' the grid; the other two differ only in the list's panel.
        MyBase.New(Titulo, {"Busca_Simples_Movimento", "Busca_Completa_Movimento", "Busca_Completa_Movimento_Datagrid"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", UserControl_Filtro,
                   Ultimos_Acessados_Titulo:="Últimos Acessados", Recentes_Salva_Busca:=True, Controlador:=Controlador,
                   UserControl_Expander_Cabecalho:=New UC_Movimento_Busca_Filtro_Cabecalho_Saida,
                   UserControl_Conteudo_Adicional:=If(Exibir_Grade_Prod_Serv, New UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida), Nothing),
                   Nome_Tela:=Nome_Tela)
    End Sub

#Region "Alterar Template"
    Private Sub Tela_Busca_Movimento_Saida_Alterou_Template(Sender As Object, Nome_Template As String) Handles MyBase.Alterou_Template
        If Nome_Template = "Busca_Completa_Movimento" Then
            Buscar.Reseta_7_Segundos()
            Dim Item_Painel_Itens As ItemsPanelTemplate = FindResource("ItemsPanel_WrapPanel")
            If Item_Painel_Itens IsNot Nothing Then ListBox_Busca.ItemsPanel = Item_Painel_Itens

            ' The editable list is started when the list has no source yet, so the default view
            ' refreshed two lines below has one.
            If ListBox_Busca.ItemsSource Is Nothing Then Controlador.Inicia_Lista_Editavel()

            Usar_Wrap_Panel = True
            CollectionViewSource.GetDefaultView(ListBox_Busca.ItemsSource).Refresh()
        Else
            Dim Item_Painel_Itens As ItemsPanelTemplate = FindResource("ItemsPanel_Stack")
            If Item_Painel_Itens IsNot Nothing Then ListBox_Busca.ItemsPanel = Item_Painel_Itens
        End If

        ' Each template except the grid one keeps the list visible and the grid collapsed.
        If DataGrid_Busca IsNot Nothing Then
            ListBox_Busca.Visibility = If(Nome_Template = "Busca_Completa_Movimento_Datagrid", Visibility.Collapsed, Visibility.Visible)
            DataGrid_Busca.Visibility = If(Nome_Template = "Busca_Completa_Movimento_Datagrid", Visibility.Visible, Visibility.Collapsed)
        End If


    End Sub
#End Region

#Region "Datagrid"
    ''' <summary>
    ''' Loaded can fire more than once in WPF, so the previous grid is removed first; without this
    ''' each load would add another grid to Grid_Busca.
    ''' </summary>
    Private Sub Tela_Busca_Movimento_Saida_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If DataGrid_Busca IsNot Nothing Then
            Grid_Busca.Children.Remove(DataGrid_Busca)
        End If

        Dim Dicionario As ResourceDictionary = Application.LoadComponent(New Uri("/S9_Recursos;component/Buscas_Templates/Busca_Completa_Movimento_Datagrid.xaml", UriKind.Relative))
        ' Takes the first JaltaRioDataGrid among the dictionary's values.
        DataGrid_Busca = (From Item In Dicionario.Values Where TypeOf Item Is JaltaRioDataGrid).FirstOrDefault()

        If DataGrid_Busca IsNot Nothing Then

            ' The template may already be chosen before this load, so visibility follows the
            ' current selection rather than a default.
            If Templates.SelectedValue IsNot Nothing AndAlso CType(Templates.SelectedValue, Template_Busca).Nome_Template = "Busca_Completa_Movimento_Datagrid" Then
                DataGrid_Busca.Visibility = Visibility.Visible
                ListBox_Busca.Visibility = Visibility.Collapsed
            Else
                DataGrid_Busca.Visibility = Visibility.Collapsed
                ListBox_Busca.Visibility = Visibility.Visible
            End If
            Grid_Busca.Children.Add(DataGrid_Busca)
        End If

    End Sub

    Private Sub DataGrid_Busca_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DataGrid_Busca.MouseDoubleClick
        If Funcoes.Verifica_Se_Clicou_Celula_Grid(e) Then
            ' Selection runs only when Funcoes.Verifica_Se_Clicou_Celula_Grid returns True for the
            ' click.
            Selecionar()
        End If
    End Sub

    Private Sub DataGrid_Busca_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles DataGrid_Busca.PreviewKeyDown
        If e.Key = Key.Enter Then
            If DataGrid_Busca.SelectedItem Is Nothing Then Exit Sub

            ' Marking Enter handled stops the DataGrid's own Enter handling, which moves to the
            ' next row. This happens even when B_Editar_Busca is visible and nothing is selected
            ' here.
            e.Handled = True
            If B_Editar_Busca.Visibility = Visibility.Collapsed Then
                Selecionar(DataGrid_Busca.SelectedItems.Cast(Of View_Movimento_Pesquisa).ToList())
            End If
        End If
    End Sub

    Protected Overrides Sub Selecionar()
        ' A visible grid passes every selected row, allowing multiple selection; otherwise the
        ' base class selects from the list.
        If DataGrid_Busca IsNot Nothing AndAlso DataGrid_Busca.Visibility = Visibility.Visible Then
            Selecionar(DataGrid_Busca.SelectedItems.Cast(Of View_Movimento_Pesquisa).ToList())
        Else
            MyBase.Selecionar()
        End If
    End Sub

    Private Sub DataGrid_Busca_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Busca.Alterou_Ordenacao
        ' Only template columns can swap their cell template. For the "Cliente" column, sorting by
        ' Codigo_Cli_For shows the code-highlight template, and any other sort path shows the
        ' name-highlight template.
        If TypeOf e.Coluna IsNot JaltaRioDataGridColuna_Template Then Exit Sub
        Dim Coluna As JaltaRioDataGridColuna_Template = e.Coluna

        Select Case Coluna.Header
            Case "Cliente"
                If e.SortMemberPath = "Codigo_Cli_For" Then
                    Coluna.CellTemplate = DataGrid_Busca.FindResource("Template_Cliente_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = DataGrid_Busca.FindResource("Template_Cliente_Destaque_Nome")
                End If
        End Select
    End Sub

    Private Sub Tela_Busca_Movimento_Saida_Depois_Pesquisa_Concluida_Foco() Handles Me.Depois_Pesquisa_Concluida_Foco
        If DataGrid_Busca IsNot Nothing Then
            DataGrid_Busca.Focus()
            ' Moves focus into the grid's first focusable element, so the keyboard can work on the
            ' results right after a search.
            DataGrid_Busca.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
        End If
    End Sub

    Private Sub DataGrid_Busca_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Busca.SelectionChanged
        ' Re-raising the grid's selection event on ListBox_Busca lets handlers attached to the
        ' list react to grid selections as well.
        ListBox_Busca.RaiseEvent(e)
    End Sub

#End Region

End Class

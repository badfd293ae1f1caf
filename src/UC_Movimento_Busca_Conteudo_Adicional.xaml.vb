' A search-screen user control that finds the enclosing Tela_Busca_Simples and listens to its
' result list. Selecting a result makes the parent's controller search that movement's items by
' its Ordem. When a template column in DataGrid_Prod_Serv is re-sorted, the control swaps the
' column's cell template to highlight whichever field, code or name, is the sort key. The
' non-generic partial class carries the XAML part, and the generic subclass adds the parent lookup
' and event wiring.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Telas.UC_Movimento_Busca_Conteudo_Adicional
Imports JaltaRio_Funcoes.Arvore_Visual
Imports System.ComponentModel
Partial Public MustInherit Class UC_Movimento_Busca_Conteudo_Adicional
    Inherits UserControl

    Protected Sub New()
        Me.InitializeComponent()
    End Sub
End Class

Public Class UC_Movimento_Busca_Conteudo_Adicional(Of Tipo_Controlador As {Classe_Movimento, IClasse_Dados_Busca_Simples, New}, Tipo_Tela As {UserControl, ITela_Edicao_Local, New})
    Inherits UC_Movimento_Busca_Conteudo_Adicional

    ''' <summary>
    ''' Caches the parent screen so the visual-tree lookup runs only until it first succeeds.
    ''' </summary>
    Private _parentScreen As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela)

    Public ReadOnly Property Tela_Pai() As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela)
        Get
            ' A Nothing result is not cached, so each later access retries the lookup, for example
            ' before the control is placed in the tree.
            If _parentScreen Is Nothing Then
                _parentScreen = Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela))(Me, Nothing)
            End If
            Return _parentScreen
        End Get
    End Property

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Subscribed to the parent's ListBox_Busca in the Loaded handler, not declared with Handles.
    ''' </summary>
    Protected Async Sub Lista_Busca_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        'Pesquisando Itens da Seleção atual
        Dim Controlador As Tipo_Controlador = Me.Tela_Pai.Controlador

        ' Added items are expected to be of type View_Movimento_Pesquisa; only the first one's
        ' Ordem is searched, and nothing is searched when no item was added.
        If e.AddedItems.Count = 0 Then Exit Sub
        Controlador.Controlador_Itens.Pesquisar(DirectCast(e.AddedItems(0), View_Movimento_Pesquisa).Ordem)
    End Sub

    Private Sub DataGrid_Prod_Serv_Alterou_Ordenacao(ByVal coluna As Object, ByVal e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Prod_Serv.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Atual As JaltaRioDataGridColuna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)

            ' Headers are matched by exact text, and any other header leaves the column's template
            ' untouched. For example, sorting "Prod./Serv." by Linha_Banco_Dados.Codigo selects
            ' Template_Prod_Serv_Destaque_Codigo, while any other sort path selects the name
            ' template. FindResource throws if a key is not found.
            Select Case Coluna_Atual.Header
                Case "Prod./Serv."
                    If e.SortMemberPath = "Linha_Banco_Dados.Codigo" Then
                        Coluna_Atual.CellTemplate = CType(Me.FindResource("Template_Prod_Serv_Destaque_Codigo"), DataTemplate)
                    Else
                        Coluna_Atual.CellTemplate = CType(Me.FindResource("Template_Prod_Serv_Destaque_Nome"), DataTemplate)
                    End If

                Case "Vendedor 1"
                    If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Vendedor" Then
                        Coluna_Atual.CellTemplate = CType(Me.FindResource("Template_Vendedor_Destaque_Codigo"), DataTemplate)
                    Else
                        Coluna_Atual.CellTemplate = CType(Me.FindResource("Template_Vendedor_Destaque_Nome"), DataTemplate)
                    End If

                Case "Vendedor 2"
                    If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Vendedor2" Then
                        Coluna_Atual.CellTemplate = CType(Me.FindResource("Template_Vendedor2_Destaque_Codigo"), DataTemplate)
                    Else
                        Coluna_Atual.CellTemplate = CType(Me.FindResource("Template_Vendedor2_Destaque_Nome"), DataTemplate)
                    End If

                Case "Comissionado"
                    If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Comissionado" Then
                        Coluna_Atual.CellTemplate = CType(Me.FindResource("Template_Comissionado_Destaque_Codigo"), DataTemplate)
                    Else
                        Coluna_Atual.CellTemplate = CType(Me.FindResource("Template_Comissionado_Destaque_Nome"), DataTemplate)
                    End If


            End Select
        End If
    End Sub

    Private Sub UC_Movimento_Busca_Conteudo_Adicional_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Registrando dados da tela de busca 
        If Me.Tela_Pai IsNot Nothing Then
            ' Removing before adding keeps exactly one subscription when Loaded fires again after
            ' the control is reloaded, so one selection never starts two searches. Removing a
            ' handler that was never attached does nothing.
            RemoveHandler Me.Tela_Pai.ListBox_Busca.SelectionChanged, AddressOf Lista_Busca_SelectionChanged
            AddHandler Me.Tela_Pai.ListBox_Busca.SelectionChanged, AddressOf Lista_Busca_SelectionChanged
        End If
    End Sub

End Class

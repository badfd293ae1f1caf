' Adapts the generic movement search screen to exit movements by overriding its setup hooks. The
' overrides load the exit operation-type grid and narrow the customer, operation and seller
' lookups, and the constructor sets the header title. Selecting a row in the result list loads
' that movement's items when the item grid is shown.
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente.Enumerador
Imports System.Windows.Controls
Imports S9_Ambiente
Imports JaltaRioControls

Public Class Tela_Movimento_Busca_Saida
    Inherits Tela_Movimento_Busca(Of Classe_Movimento_Saida_Tela_Saida)

    Public Sub New(Controlador_Movimento As Classe_Movimento,
                   Container_Busca As Grid,
                   Container_Busca_Desabilitar As Grid,
                   Permite_Checkout As Boolean)
        MyBase.New(Controlador_Movimento,
                   Container_Busca,
                   Container_Busca_Desabilitar,
                   Permite_Checkout)

        ' _Titulo is a plain field, so the header binding is refreshed by hand to show the new
        ' title.
        _Titulo = "Saídas"

        Cab_Nome.GetBindingExpression(TextBlock.TextProperty).UpdateTarget()
    End Sub

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        ' The grid is looked up in the resources by key and placed in the host panel.
        Grid_Host_Tipo_Op.Children.Add(CType(FindResource("Grid_Tipos_Operacoes_Saida"), UIElement))
    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()

        ' Base setup runs first, then the customer lookup is narrowed to records flagged as
        ' customers.
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = True
    End Sub

    Protected Overrides Sub Prepara_Filtros_Operacao()
        MyBase.Prepara_Filtros_Operacao()

        ' Restricts the operation lookup to exit operations after the base filters are set.
        _Tela_Busca_Operacao.Controlador.Operacao = Tipos_Operacao.Saida
    End Sub

    Protected Overrides Sub Prepara_Filtros_Vendedor()
        MyBase.Prepara_Filtros_Vendedor()

        ' Restricts the seller lookup to records flagged as sellers.
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True
    End Sub

    Protected Shadows Sub Lista_Busca_SelectionChanged(sender As Object,
                                                       e As SelectionChangedEventArgs) Handles Lista_Busca.SelectionChanged
        ' When the product/service grid is hidden, nothing is loaded for the selection.
        If Exibe_Grade_Prod_Serv = False Then Exit Sub

        If e.AddedItems.Count > 0 Then
            ' Only the first newly selected row is used. Its Ordem identifies the movement whose
            ' items are searched.
            Controlador_Movimento.Controlador_Itens.Pesquisar(CType(e.AddedItems.Item(0), View_Movimento_Pesquisa).Ordem)
        End If
    End Sub
End Class

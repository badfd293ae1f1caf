Imports S9_Classe_Dados

''' <summary>
''' Report of the sales of a period by area: the customers of each city (of the city chosen in
''' Cidade, of all when none) with their sales, the cities in name order, each with its subtotal.
''' The other filters are those of the report of sales by customer.
''' </summary>
Public Class Classe_Vendas_Por_Area_Relatorio
    Inherits Classe_Vendas_Por_Cliente_Relatorio

    Private _Cidade As String

    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(value As String)
            SetProperty(_Cidade, value)
        End Set
    End Property

    ''' <summary>The lines by customer of the sales of the city (all when Cidade is blank), by city and then the largest first.</summary>
    Public Function Por_Area(Vendas As IEnumerable(Of Movimento), Clientes As IDictionary(Of Integer, Cli_For)) As List(Of Linha_Vendas_Cliente)
        Dim Da_Cidade = Vendas.Where(Function(V) String.IsNullOrWhiteSpace(Cidade) OrElse
                                                 (Clientes.ContainsKey(V.Ordem_Cli_For) AndAlso String.Equals(Clientes(V.Ordem_Cli_For).Cidade, Cidade, StringComparison.OrdinalIgnoreCase)))
        Dim Linhas = Totalizar_Por_Cliente(Da_Cidade, Clientes)
        For Each Linha In Linhas
            Linha.Cidade = If(Clientes.ContainsKey(Linha.Ordem_Cli_For), Clientes(Linha.Ordem_Cli_For).Cidade, "")
        Next
        Return Linhas.OrderBy(Function(L) L.Cidade).ThenByDescending(Function(L) L.Total).ToList()
    End Function

    ''' <summary>Reads the sales of the filters by city and customer; Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Vendas()
        Pesquisa_Vendas_Cliente()
    End Sub

    Protected Overrides Function Totalizar(Clientes As Dictionary(Of Integer, Cli_For)) As List(Of Linha_Vendas_Cliente)
        Return Por_Area(Vendas, Clientes)
    End Function

    Public Overrides Sub Abrir_Relatorio()
        Dim Layout = Novo_Modelo("Vendas por Área")
        Layout.Campo_Grupo = "Cidade"
        Layout.Titulo_Grupo = "Cidade: "
        Layout.Filtro("Cidade", Cidade)
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Cliente").Coluna("Quantidade", "Vendas", "N0", True).Coluna("Total", "Total", "N2", True)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class

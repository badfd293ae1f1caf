Imports S9_Classes
Imports Xunit

Public Class Compras_Fornecedor_Relatorio_Testes

    <Fact>
    Public Sub Compras_Somadas_Por_Fornecedor()
        Dim Compras = {New Linha_Compra_Fornecedor With {.Fornecedor = "2 - Beta", .Quantidade = 1, .Total = 50D},
                       New Linha_Compra_Fornecedor With {.Fornecedor = "1 - Alfa", .Quantidade = 1, .Total = 30D},
                       New Linha_Compra_Fornecedor With {.Fornecedor = "2 - Beta", .Quantidade = 1, .Total = 20D}}
        Dim Linhas = Classe_Compras_Por_Fornecedor_Relatorio.Por_Fornecedor(Compras)
        Assert.Equal({"1 - Alfa", "2 - Beta"}, Linhas.Select(Function(L) L.Fornecedor))
        Assert.Equal({1, 2}, Linhas.Select(Function(L) L.Quantidade))
        Assert.Equal({30D, 70D}, Linhas.Select(Function(L) L.Total))
    End Sub

End Class

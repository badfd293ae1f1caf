Imports S9_Classes
Imports Xunit

Public Class Produtos_Comprar_Demanda_Relatorio_Testes

    <Fact>
    Public Sub Compra_O_Que_Falta_A_Demanda_Dos_Produtos_Ja_Comprados()
        Dim Linhas = {New Linha_Produto_Comprar_Demanda With {.Produto = "ARAME", .Estoque = 2, .Vendas_Trinta_Dias = 10, .Vendas_Noventa_Dias = 15, .Comprado = True},
                      New Linha_Produto_Comprar_Demanda With {.Produto = "PREGO", .Estoque = 1, .Vendas_Trinta_Dias = 3, .Vendas_Noventa_Dias = 36, .Comprado = True},
                      New Linha_Produto_Comprar_Demanda With {.Produto = "COLA", .Estoque = 20, .Vendas_Trinta_Dias = 5, .Vendas_Noventa_Dias = 9, .Comprado = True},
                      New Linha_Produto_Comprar_Demanda With {.Produto = "LIXA", .Estoque = 0, .Vendas_Trinta_Dias = 4, .Vendas_Noventa_Dias = 4}}
        Dim A_Comprar = Classe_Produtos_Comprar_Demanda_Relatorio.Produtos_A_Comprar_Demanda(Linhas, 30, 90, False, False, 0D, 4)
        Assert.Equal({"PREGO", "ARAME"}, A_Comprar.Select(Function(L) L.Produto))
        Assert.Equal({12D, 10D}, A_Comprar.Select(Function(L) L.Demanda))
        Assert.Equal({11D, 8D}, A_Comprar.Select(Function(L) L.Quantidade))
    End Sub

End Class

Imports S9_Classes
Imports Xunit

Public Class Ultima_Compra_Relatorios_Testes

    <Fact>
    Public Sub Ultima_Compra_De_Cada_Produto_Na_Ordem_Do_Tipo()
        Dim Compras = {New Linha_Ultima_Compra With {.Ordem_Prod_Serv = 1, .Produto = "PREGO", .Fornecedor = "B", .Data = #3/1/2026#, .Sequencia = 5, .Preco_Unitario = 1D},
                       New Linha_Ultima_Compra With {.Ordem_Prod_Serv = 1, .Produto = "PREGO", .Fornecedor = "C", .Data = #3/10/2026#, .Sequencia = 8, .Preco_Unitario = 2D},
                       New Linha_Ultima_Compra With {.Ordem_Prod_Serv = 1, .Produto = "PREGO", .Fornecedor = "A", .Data = #3/10/2026#, .Sequencia = 9, .Preco_Unitario = 3D},
                       New Linha_Ultima_Compra With {.Ordem_Prod_Serv = 2, .Produto = "ARAME", .Fornecedor = "B", .Data = #2/1/2026#, .Sequencia = 2, .Preco_Unitario = 4D}}

        Dim Por_Produto = Classe_Ultima_Compra_Relatorio.Ultimas(Compras, Tipo_Ultima_Compra_Relatorio.Por_Produto)
        Assert.Equal({"ARAME", "PREGO"}, Por_Produto.Select(Function(L) L.Produto))
        Assert.Equal({4D, 3D}, Por_Produto.Select(Function(L) L.Preco_Unitario))
        Assert.Equal({"A", "B"}, Classe_Ultima_Compra_Relatorio.Ultimas(Compras, Tipo_Ultima_Compra_Relatorio.Por_Fornecedor).Select(Function(L) L.Fornecedor))
        Assert.Equal({"PREGO", "ARAME"}, Classe_Ultima_Compra_Relatorio.Ultimas(Compras, Tipo_Ultima_Compra_Relatorio.Por_Data).Select(Function(L) L.Produto))
    End Sub

End Class

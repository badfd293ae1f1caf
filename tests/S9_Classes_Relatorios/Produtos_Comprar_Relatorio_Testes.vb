Imports S9_Classes
Imports Xunit

Public Class Produtos_Comprar_Relatorio_Testes

    <Fact>
    Public Sub Compra_Ate_O_Ideal_Menos_O_Ja_Pedido_So_No_Minimo_Ou_Abaixo()
        Dim Linhas = {New Linha_Produto_Comprar With {.Produto = "ARAME", .Estoque = 2, .Estoque_Minimo = 5, .Estoque_Ideal = 20, .Pedidos = 8},
                      New Linha_Produto_Comprar With {.Produto = "PREGO", .Estoque = 6, .Estoque_Minimo = 5, .Estoque_Ideal = 20},
                      New Linha_Produto_Comprar With {.Produto = "COLA", .Estoque = -1, .Estoque_Minimo = 3}}
        Dim A_Comprar = Classe_Produtos_Comprar_Relatorio.Produtos_A_Comprar(Linhas, 4)
        Assert.Equal({"ARAME", "COLA"}, A_Comprar.Select(Function(L) L.Produto))
        Assert.Equal({18D, 4D}, A_Comprar.Select(Function(L) L.Abaixo_Ideal))
        Assert.Equal({10D, 4D}, A_Comprar.Select(Function(L) L.Quantidade))
    End Sub

    <Fact>
    Public Sub Pedido_Maior_Que_A_Falta_Nao_Compra_Negativo()
        Dim Linha = New Linha_Produto_Comprar With {.Produto = "ARAME", .Estoque = 0, .Estoque_Minimo = 2, .Estoque_Ideal = 10, .Pedidos = 15}
        Assert.Equal(0D, Classe_Produtos_Comprar_Relatorio.Produtos_A_Comprar({Linha}, 2).Single().Quantidade)
    End Sub

End Class

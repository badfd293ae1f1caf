Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class ProdServ_Classificacao_ABC_Testes

    ''' <summary>
    ''' The products sold in the period by the branch are classed by their share of what was sold (value or quantity):
    ''' A within the first share, B within the next, C the rest; other branches, other dates and entries do not count.
    ''' </summary>
    <Fact>
    Public Sub Produtos_Classificados_Pelas_Vendas_Do_Periodo()
        Dim Movimentos = {New Movimento With {.Ordem = 1, .Ordem_Filial = 1, .Entrada_Saida = "S", .Data = New Date(2024, 5, 10)},
                          New Movimento With {.Ordem = 2, .Ordem_Filial = 2, .Entrada_Saida = "S", .Data = New Date(2024, 5, 10)},
                          New Movimento With {.Ordem = 3, .Ordem_Filial = 1, .Entrada_Saida = "S", .Data = New Date(2024, 7, 1)},
                          New Movimento With {.Ordem = 4, .Ordem_Filial = 1, .Entrada_Saida = "E", .Data = New Date(2024, 5, 10)}}.AsQueryable()
        Dim Item = Function(Movimento As Integer, Produto As Integer, Quantidade As Decimal, Total As Decimal) New View_Movimento_Prod_Serv With {
                       .Ordem_Movimento = Movimento, .Ordem_Prod_Serv = Produto, .Quantidade = Quantidade, .Preco_Total_Com_Desconto = Total}
        Dim Itens = {Item(1, 1, 1D, 80D), Item(1, 2, 1D, 15D), Item(1, 3, 100D, 5D), Item(2, 2, 500D, 900D), Item(3, 3, 1D, 900D), Item(4, 2, 1D, 900D)}.AsQueryable()

        Dim Por_Valor = Classe_Classificacao_ABC.Classes_Produtos(Itens, Movimentos, New Date(2024, 5, 1), New Date(2024, 5, 31), 1, False, 70D, 20D)
        Assert.Equal("A", Por_Valor(1))
        Assert.Equal("B", Por_Valor(2))
        Assert.Equal("C", Por_Valor(3))

        Dim Por_Quantidade = Classe_Classificacao_ABC.Classes_Produtos(Itens, Movimentos, New Date(2024, 5, 1), New Date(2024, 5, 31), 1, True, 70D, 20D)
        Assert.Equal("A", Por_Quantidade(3))
        Assert.Equal("C", Por_Quantidade(1))

        Dim Todas_Filiais = Classe_Classificacao_ABC.Classes_Produtos(Itens, Movimentos, New Date(2024, 5, 1), New Date(2024, 5, 31), 0, False, 70D, 20D)
        Assert.Equal("A", Todas_Filiais(2))
    End Sub

End Class

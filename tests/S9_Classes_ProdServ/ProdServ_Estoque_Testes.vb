Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class ProdServ_Estoque_Testes

    <Fact>
    Public Sub Estoque_soma_entradas_e_subtrai_saidas_efetivadas_da_filial()
        Dim Movimentos As New List(Of Movimento) From {
            New Movimento With {.Ordem = 1, .Ordem_Filial = 1, .Entrada_Saida = "E"},
            New Movimento With {.Ordem = 2, .Ordem_Filial = 1, .Entrada_Saida = "S"},
            New Movimento With {.Ordem = 3, .Ordem_Filial = 2, .Entrada_Saida = "E"}}
        Dim Itens As New List(Of View_Movimento_Prod_Serv) From {
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 9, .Quantidade = 10, .Estoque_Efetivado = 10},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 9, .Quantidade = 3, .Estoque_Efetivado = 3},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 9, .Quantidade = 4, .Estoque_Efetivado = 0},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 9, .Quantidade = 5, .Estoque_Efetivado = 5, .Linha_Excluida = True},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 8, .Quantidade = 6, .Estoque_Efetivado = 6},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 3, .Ordem_Prod_Serv = 9, .Quantidade = 2, .Estoque_Efetivado = 2}}

        Assert.Equal(7D, Classe_ProdServ_Estoque.Saldo(Itens.AsQueryable(), Movimentos.AsQueryable(), 9, 1))
        Assert.Equal(9D, Classe_ProdServ_Estoque.Saldo(Itens.AsQueryable(), Movimentos.AsQueryable(), 9, 0))
        Assert.Equal(0D, Classe_ProdServ_Estoque.Saldo(Itens.AsQueryable(), Movimentos.AsQueryable(), 7, 0))
    End Sub

    <Fact>
    Public Sub Busca_sem_estoque_desmarcado_lista_so_produtos_com_saldo_na_filial()
        Dim Movimentos As New List(Of Movimento) From {
            New Movimento With {.Ordem = 1, .Ordem_Filial = 1, .Entrada_Saida = "E"},
            New Movimento With {.Ordem = 2, .Ordem_Filial = 1, .Entrada_Saida = "S"}}
        Dim Itens As New List(Of View_Movimento_Prod_Serv) From {
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 1, .Quantidade = 2, .Estoque_Efetivado = 2},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 2, .Quantidade = 2, .Estoque_Efetivado = 2},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 2, .Quantidade = 2, .Estoque_Efetivado = 2}}
        Dim Produtos As New List(Of Prod_Serv) From {New Prod_Serv With {.Ordem = 1}, New Prod_Serv With {.Ordem = 2}, New Prod_Serv With {.Ordem = 3}}

        Dim Com_Saldo = Classe_ProdServ_Estoque.Com_Estoque(Produtos.AsQueryable(), Itens.AsQueryable(), Movimentos.AsQueryable(), 1).Select(Function(P) P.Ordem).ToArray()

        Assert.Equal({1}, Com_Saldo)
    End Sub

End Class

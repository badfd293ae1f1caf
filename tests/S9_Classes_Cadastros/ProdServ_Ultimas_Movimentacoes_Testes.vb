Imports S9_Classes
Imports Xunit

Public Class ProdServ_Ultimas_Movimentacoes_Testes

    <Fact>
    Public Sub Cada_movimentacao_mostra_o_estoque_depois_dela_e_as_mais_novas_vem_primeiro()
        Dim Linhas As New List(Of sp_Prod_Serv_Ultimas_Movimentacoes_Result) From {
            New sp_Prod_Serv_Ultimas_Movimentacoes_Result With {.Ordem = 3, .Data = New Date(2026, 5, 3), .Entrada_Saida = "S", .Qtde_Movimentada = 4},
            New sp_Prod_Serv_Ultimas_Movimentacoes_Result With {.Ordem = 1, .Data = New Date(2026, 5, 1), .Entrada_Saida = "E", .Qtde_Movimentada = 10},
            New sp_Prod_Serv_Ultimas_Movimentacoes_Result With {.Ordem = 2, .Data = New Date(2026, 5, 2), .Entrada_Saida = "E", .Qtde_Movimentada = 2.5D}}

        Dim Lista = Classe_ProdServ_Ultimas_Movimentacoes.Com_Estoque_Final(Linhas)

        Assert.Equal({3, 2, 1}, Lista.Select(Function(L) L.Ordem).ToArray())
        Assert.Equal({8.5D, 12.5D, 10D}, Lista.Select(Function(L) L.Estoque_Final).ToArray())
    End Sub

End Class

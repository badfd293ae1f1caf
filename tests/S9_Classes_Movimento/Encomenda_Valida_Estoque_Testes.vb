Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Encomenda_Valida_Estoque_Testes

    <Fact>
    Public Sub Estoque_Vai_As_Encomendas_Do_Produto_Por_Data()
        ' The stock read for the first order (5) leaves out the 1 the later order had reserved.
        Dim Anterior As New Encomendas With {.Ordem = 1, .Ordem_Filial = 1, .Ordem_Prod_Serv = 7, .Quantidade = 3, .Data = #2026-12-05#}
        Dim Posterior As New Encomendas With {.Ordem = 2, .Ordem_Filial = 1, .Ordem_Prod_Serv = 7, .Quantidade = 4, .Data = #2026-12-10#, .Reservado = True, .Quantidade_Disponivel = 1}
        Dim Sem_Estoque As New Encomendas With {.Ordem = 3, .Ordem_Filial = 1, .Ordem_Prod_Serv = 8, .Quantidade = 2, .Data = #2026-12-01#}
        Classe_Movimento_Encomendas.Distribuir_Estoque({Posterior, Sem_Estoque, Anterior}, Function(E) If(E.Ordem = 1, 4D, -1D))
        Assert.Equal({3D, 2D, 0D}, {Anterior.Quantidade_Disponivel, Posterior.Quantidade_Disponivel, Sem_Estoque.Quantidade_Disponivel})
        ' What each takes is reserved for it, so a run for one customer and a new order leave it out (Estoque_Disponivel).
        Assert.Equal({True, True, False}, {Anterior.Reservado, Posterior.Reservado, Sem_Estoque.Reservado})
    End Sub

End Class

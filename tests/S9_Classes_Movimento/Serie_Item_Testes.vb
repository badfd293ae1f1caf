Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Serie_Item_Testes

    <Fact>
    Public Sub Entrada_Traz_Serie_Nova_E_Saida_Leva_Serie_Disponivel()
        Dim Series As New Classe_Movimento_Item_Serie(New Movimento_Item_Saida)
        Series.Nova_Linha()
        Dim Disponivel As New Prod_Serv_Serie With {.Ordem = 4, .Serie = "X1", .Disponivel = True}
        Dim Vendida As New Prod_Serv_Serie With {.Ordem = 5, .Serie = "X2", .Disponivel = False}

        Assert.True(Series.Serie_Serve(Nothing, True))
        Assert.False(Series.Serie_Serve(Disponivel, True))
        Assert.False(Series.Serie_Serve(Nothing, False))
        Assert.False(Series.Serie_Serve(Vendida, False))
        Assert.True(Series.Serie_Serve(Disponivel, False))
        Assert.Equal(4, Series.Linha.Ordem_Prod_Serv_Serie)
    End Sub

End Class

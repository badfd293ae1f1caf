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

    <Fact>
    Public Sub Cada_Serie_Gravada_Fica_No_Item_E_A_Proxima_Comeca_Em_Branco()
        Dim Series As New Classe_Movimento_Item_Serie(New Movimento_Item_Saida)

        Series.Linha.Serie = "A1"
        Series.Gravar_Linha()
        Series.Linha.Serie = "A2"
        Series.Gravar_Linha()

        Assert.Equal({"A1", "A2"}, Series.Lista_Utilizados.Select(Function(L) L.Serie))
        Assert.Null(Series.Linha.Serie)
    End Sub

End Class

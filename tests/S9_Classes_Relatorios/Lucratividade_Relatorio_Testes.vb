Imports S9_Classes
Imports Xunit

Public Class Lucratividade_Relatorio_Testes

    <Fact>
    Public Sub Lucratividade_Soma_Venda_E_Custo_Por_Grupo_E_Calcula_A_Margem()
        Dim Itens = {Tuple.Create("Bebidas", 2D, 20D, 6D), Tuple.Create("Bebidas", 1D, 10D, 6D), Tuple.Create("Limpeza", 4D, 8D, 1.5D)}

        Dim Linhas = Classe_Lucratividade_Relatorio.Agrupar(Itens)

        Assert.Equal({"Bebidas", "Limpeza"}, Linhas.Select(Function(L) L.Grupo))
        Assert.Equal({30D, 18D, 12D, 40D}, {Linhas(0).Venda, Linhas(0).Custo, Linhas(0).Lucro, Linhas(0).Margem})
        Assert.Equal({8D, 6D, 2D, 25D}, {Linhas(1).Venda, Linhas(1).Custo, Linhas(1).Lucro, Linhas(1).Margem})
    End Sub

End Class

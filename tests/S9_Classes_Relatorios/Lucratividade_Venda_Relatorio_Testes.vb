Imports S9_Classes
Imports Xunit

Public Class Lucratividade_Venda_Relatorio_Testes

    <Fact>
    Public Sub Itens_Somados_Por_Venda_Com_Lucro_E_Margem()
        Dim Item1 = Classe_Lucratividade_Venda_Relatorio.Nova_Linha(100D, 60D)
        Item1.Sequencia = 10 : Item1.Data = #3/2/2026# : Item1.Quantidade = 2D
        Dim Item2 = Classe_Lucratividade_Venda_Relatorio.Nova_Linha(100D, 90D)
        Item2.Sequencia = 10 : Item2.Data = #3/2/2026# : Item2.Quantidade = 1D
        Assert.Equal(40D, Item1.Margem)

        Dim Venda = Classe_Lucratividade_Venda_Relatorio.Por_Venda({Item1, Item2}).Single()
        Assert.Equal(3D, Venda.Quantidade)
        Assert.Equal(50D, Venda.Lucro)
        Assert.Equal(25D, Venda.Margem)
    End Sub

End Class

Imports S9_Classes
Imports Xunit

Public Class Comissoes_Por_Lucro_Relatorio_Testes

    <Fact>
    Public Sub Comissao_Sobre_O_Lucro_Da_Venda()
        Dim Linha = Classe_Comissoes_Por_Lucro_Relatorio.Nova_Linha(300D, 180.5D, 5D)
        Assert.Equal(119.5D, Linha.Lucro)
        ' 5% of the profit (5.975), not of the 300 sold.
        Assert.Equal(5.98D, Linha.Comissao)
    End Sub

End Class

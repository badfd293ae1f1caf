Imports S9_Classes
Imports Xunit

Public Class Acompanhamento_Venda_Relatorio_Testes

    <Fact>
    Public Sub Vendido_Contra_Referencia_Da_Diferenca_E_Seu_Percentual()
        Dim Linha = Classe_Acompanhamento_Venda_Relatorio.Nova_Linha("7 - Mesa", 3D, 330D, 300D)
        Assert.Equal(30D, Linha.Diferenca)
        Assert.Equal(10D, Linha.Percentual)
        Assert.Equal(0D, Classe_Acompanhamento_Venda_Relatorio.Nova_Linha("8 - Vaso", 1D, 20D, 0D).Percentual)
    End Sub

End Class

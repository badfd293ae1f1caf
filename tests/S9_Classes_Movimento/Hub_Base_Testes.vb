Imports S9_Classes
Imports Xunit

Public Class Hub_Base_Testes

    <Fact>
    Public Sub Desconto_Rateado_Pelos_Itens_Na_Proporcao_Fecha_O_Valor()
        Dim Partes = Classe_Movimento_Descontos_Sobre_Itens.Ratear({100D, 200D, 0.01D}, 10D)
        Assert.Equal({3.33D, 6.67D, 0D}, Partes.ToArray())
        Assert.Equal(10D, Partes.Sum())
        Assert.Equal({0D, 0D}, Classe_Movimento_Descontos_Sobre_Itens.Ratear({0D, 0D}, 10D).ToArray())
    End Sub

    <Fact>
    Public Sub Comissao_Cai_Na_Proporcao_Do_Total()
        Assert.Equal(4.5D, Classe_Movimento.Comissao_Proporcional(5D, 100D, 90D))
        Assert.Equal(5D, Classe_Movimento.Comissao_Proporcional(5D, 100D, 110D))
    End Sub

End Class

Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports Xunit

Public Class Entradas_Saidas_Relatorio_Testes

    <Fact>
    Public Sub Relatorio_Aberto_Pela_Entrada_Le_As_Entradas()
        Assert.True(New Classe_Entradas_Saidas_Relatorio(Tipo_Relatorio_Movimento_Tipo_Movimento.Rel_Entradas).Entradas)
        Assert.False(New Classe_Entradas_Saidas_Relatorio(Tipo_Relatorio_Movimento_Tipo_Movimento.Saida).Entradas)
    End Sub

End Class

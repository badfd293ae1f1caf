Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports Xunit

Public Class Impostos_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Situacao_Do_ICMS_Diz_O_Que_Se_Calcula()
        Dim Lista = New Fonte_Dados_ICMS().Itens().ToDictionary(Function(F) F.Codigo, Function(F) F.Configuracao)
        Assert.Equal(21, Lista.Count)
        Assert.True(Lista("10").Configuracao_Normal.Obrigar_ICMS AndAlso Lista("10").Configuracao_Substituicao.Obrigar_ICMS)
        Assert.True(Lista("90").Configuracao_Normal.Exibe_ICMS AndAlso Not Lista("90").Configuracao_Normal.Obrigar_ICMS)
        Assert.Equal(Modalidade_ICMS_Normal.Isento, Lista("40").Configuracao_Normal.Obrigar_Base_Calculo_Normal)
        Assert.True(Lista("51").Configuracao_Normal.Obrigar_ICMS_Diferido)
        Assert.Equal("60", Lista("500").CST)
        Assert.False(Lista("500").Configuracao_Normal.Exibe_ICMS OrElse Lista("500").Configuracao_Substituicao.Exibe_ICMS)
        Assert.True(Lista("202").Configuracao_Substituicao.Exibe_ICMS AndAlso Not Lista("202").Configuracao_Normal.Exibe_ICMS)
        Assert.True(Lista("101").Configuracao_Normal.Exibir_ICMS_Simples)
    End Sub

    <Fact>
    Public Sub Situacao_Do_PIS_COFINS_E_Do_IPI_Diz_O_Que_Se_Calcula()
        Dim PIS = New Fonte_Dados_PIS_COFINS().Itens().ToDictionary(Function(F) F.Codigo, Function(F) F.Configuracao)
        Assert.True(PIS("01").Configuracao_Normal.Obrigar_PIS_COFINS)
        Assert.True(PIS("53").Configuracao_Normal.Obrigar_PIS_COFINS)
        Assert.True(PIS("99").Configuracao_Normal.Exibir_PIS_COFINS AndAlso Not PIS("99").Configuracao_Normal.Obrigar_PIS_COFINS)
        Assert.True(PIS("05").Configuracao_Substituicao.Obrigar_PIS_COFINS AndAlso Not PIS("05").Configuracao_Normal.Exibir_PIS_COFINS)
        Assert.False(PIS("07").Configuracao_Normal.Exibir_PIS_COFINS)
        Assert.False(New Fonte_Dados_PIS_COFINS(New PIS_COFINS_CST.CST_Nulo).Configuracao.Configuracao_Normal.Exibir_PIS_COFINS)

        Dim IPI = New Fonte_Dados_IPI().Itens().ToDictionary(Function(F) F.CST, Function(F) F.Configuracao.Configuracao)
        Assert.True(IPI("50").Obrigar_IPI)
        Assert.True(IPI("99").Exibir_IPI AndAlso Not IPI("99").Obrigar_IPI)
        Assert.False(IPI("52").Exibir_IPI)
    End Sub

End Class

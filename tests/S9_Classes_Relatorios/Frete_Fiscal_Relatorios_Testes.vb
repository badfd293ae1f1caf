Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Frete_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Relatorio_De_Frete_Da_Uma_Linha_Por_Estado_Do_Calculo_E_Uma_Por_Faixa_De_Peso()
        Dim Frete As New Frete With {.Codigo = "1", .Nome = "Transp"}
        Frete.Frete_Estado.Add(New Frete_Estado With {.Estado = "SP", .Tipo_Calculo = "I", .Capital_Item_Primeiro = 10})
        Dim Peso As New Frete_Estado With {.Estado = "RJ", .Tipo_Calculo = "P"}
        Peso.Frete_Peso.Add(New Frete_Peso With {.Peso_Inicial = 5, .Peso_Final = 10, .Valor_Primeiro = 20})
        Peso.Frete_Peso.Add(New Frete_Peso With {.Peso_Inicial = 0, .Peso_Final = 5, .Valor_Primeiro = 12})
        Frete.Frete_Estado.Add(Peso)

        Dim Por_Item = Classe_Frete_Relatorio.Montar_Linhas({Frete}, "", Classe_Frete_Relatorio.Por_Item)
        Assert.Equal({"SP"}, Por_Item.Select(Function(L) L.Estado))
        Assert.Equal(10D, Por_Item(0).Capital_Item_Primeiro)
        Dim Por_Peso = Classe_Frete_Relatorio.Montar_Linhas({Frete}, "RJ", Classe_Frete_Relatorio.Por_Peso)
        Assert.Equal({12D, 20D}, Por_Peso.Select(Function(L) L.Valor_Primeiro))
        Assert.Empty(Classe_Frete_Relatorio.Montar_Linhas({Frete}, "SP", Classe_Frete_Relatorio.Por_Peso))
    End Sub

End Class

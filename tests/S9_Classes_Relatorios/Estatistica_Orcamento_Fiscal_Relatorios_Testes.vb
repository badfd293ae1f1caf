Imports S9_Classes
Imports Xunit

Public Class Estatistica_Orcamento_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Estatistica_De_Orcamentos_Conta_Soma_E_Media_Por_Vendedor()
        Dim Orcamentos = {New Linha_Orcamento_Relatorio With {.Vendedor = "2 - BIA", .Quantidade = 1, .Valor = 100D},
                          New Linha_Orcamento_Relatorio With {.Vendedor = "1 - ANA", .Quantidade = 1, .Valor = 50D},
                          New Linha_Orcamento_Relatorio With {.Vendedor = "2 - BIA", .Quantidade = 1, .Valor = 25D}}

        Dim Linhas = Classe_Estatistica_Orcamento_Relatorio.Por_Vendedor(Orcamentos)

        Assert.Equal({"1 - ANA", "2 - BIA"}, Linhas.Select(Function(L) L.Vendedor))
        Assert.Equal({1, 2}, Linhas.Select(Function(L) L.Quantidade))
        Assert.Equal({50D, 62.5D}, Linhas.Select(Function(L) L.Media))
    End Sub

End Class

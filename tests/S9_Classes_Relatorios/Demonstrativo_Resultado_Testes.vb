Imports S9_Classes
Imports Xunit

Public Class Demonstrativo_Resultado_Testes

    <Fact>
    Public Sub Resultado_Tira_Da_Receita_Custo_Taxas_E_Despesas_Com_A_Parte_De_Cada_Um()
        Dim Despesas = {New KeyValuePair(Of String, Decimal)("Aluguel", 100D), New KeyValuePair(Of String, Decimal)("Energia", 150D)}

        Dim Linhas = Classe_Demonstrativo_Resultado_Relatorio.Montar_Linhas("03/2026", 1000D, 400D, 50D, Despesas)

        Assert.Equal({"Receita das vendas", "Custo das mercadorias vendidas", "Taxas de cartões", "Lucro bruto", "Energia", "Aluguel", "Resultado do período"},
                     Linhas.Select(Function(L) L.Descricao))
        Assert.Equal({1000D, -400D, -50D, 550D, -150D, -100D, 300D}, Linhas.Select(Function(L) L.Valor))
        Assert.Equal(30D, Linhas.Last().Percentual)
        Assert.DoesNotContain(Classe_Demonstrativo_Resultado_Relatorio.Montar_Linhas("x", 0D, 0D, 0D, {}), Function(L) L.Descricao = "Taxas de cartões")
    End Sub

End Class

Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Carne_Codigo_Barras_Relatorios_Testes

    <Fact>
    Public Sub Cada_Venda_Faz_Um_Carne_Numerado_Com_A_Sequencia_Da_Venda()
        Dim Contas = {New Financeiro_Contas With {.Ordem = 12, .Ordem_Pai = 8, .Data_Vencimento = #4/10/2026#, .Valor_Total = 30D},
                      New Financeiro_Contas With {.Ordem = 11, .Ordem_Pai = 8, .Data_Vencimento = #3/10/2026#, .Valor_Total = 30D},
                      New Financeiro_Contas With {.Ordem = 20, .Ordem_Pai = 9, .Data_Vencimento = #3/20/2026#, .Valor_Total = 45D}}

        Dim Linhas = Classe_Emissao_Carne_Codigo_Barras_Relatorio.Montar_Carnes(Contas, New Dictionary(Of Integer, String) From {{8, "501"}, {9, "502"}})

        Assert.Equal({"501", "501", "502"}, Linhas.Select(Function(L) L.Documento))
        Assert.Equal({"1/2", "2/2", "1/1"}, Linhas.Select(Function(L) L.Parcela))
        Assert.Equal("000000000011", Linhas(0).Codigo_Barras)
    End Sub

    <Fact>
    Public Sub O_Carne_Leva_O_Cliente_Da_Conta()
        Dim Contas = {New Financeiro_Contas With {.Ordem = 11, .Ordem_Pai = 8, .Ordem_Cli_For = 5, .Data_Vencimento = #3/10/2026#, .Valor_Total = 30D}}

        Dim Linhas = Classe_Emissao_Carne_Codigo_Barras_Relatorio.Montar_Carnes(Contas, Nothing, New Dictionary(Of Integer, String) From {{5, "42 - ANA SOUZA"}})

        Assert.Equal("42 - ANA SOUZA", Linhas.Single().Cliente)
    End Sub

End Class

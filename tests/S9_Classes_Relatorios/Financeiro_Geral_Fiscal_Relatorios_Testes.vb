Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Financeiro_Geral_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Financeiro_Geral_Separa_As_Contas_Vencidas_De_Hoje_E_A_Vencer()
        Dim Contas = {New Financeiro_Contas With {.Data_Vencimento = #1/9/2026#, .Valor_Total = 10D},
                      New Financeiro_Contas With {.Data_Vencimento = #1/10/2026 3:00:00 PM#, .Valor_Total = 20D},
                      New Financeiro_Contas With {.Data_Vencimento = #1/11/2026#, .Valor_Total = 30D},
                      New Financeiro_Contas With {.Data_Vencimento = #12/1/2025#, .Valor_Total = 5D}}

        Dim Linhas = Classe_Financeiro_Geral_Relatorio.Resumo(Classe_Financeiro_Geral_Relatorio.Receber, Contas, #1/10/2026#)

        Assert.Equal({"Vencidas", "Vencendo hoje", "A vencer"}, Linhas.Select(Function(L) L.Descricao))
        Assert.Equal({2, 1, 1}, Linhas.Select(Function(L) L.Quantidade))
        Assert.Equal({15D, 20D, 30D}, Linhas.Select(Function(L) L.Valor))
    End Sub

End Class

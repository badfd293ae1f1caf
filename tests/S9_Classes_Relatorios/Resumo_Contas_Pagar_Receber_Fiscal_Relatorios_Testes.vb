Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Resumo_Contas_Pagar_Receber_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Resumo_Diario_Soma_Por_Vencimento_Com_Saldo_Do_Dia_E_Acumulado()
        Dim Contas = {New Financeiro_Contas With {.Pagar_Receber = "R", .Data_Vencimento = #1/6/2026 10:00:00 AM#, .Valor_Total = 100D},
                      New Financeiro_Contas With {.Pagar_Receber = "P", .Data_Vencimento = #1/5/2026#, .Valor_Total = 30D},
                      New Financeiro_Contas With {.Pagar_Receber = "R", .Data_Vencimento = #1/5/2026#, .Valor_Total = 50D},
                      New Financeiro_Contas With {.Pagar_Receber = "P", .Data_Vencimento = #1/6/2026#, .Valor_Total = 150D}}

        Dim Dias = Classe_Resumo_Contas_Pagar_Receber_Relatorio.Resumir(Contas, "R")

        Assert.Equal({#1/5/2026#, #1/6/2026#}, Dias.Select(Function(D) D.Data))
        Assert.Equal({20D, -50D}, Dias.Select(Function(D) D.Saldo_Dia))
        Assert.Equal({20D, -30D}, Dias.Select(Function(D) D.Saldo_Acumulado))
    End Sub

    ''' <summary>A credit partly withdrawn stays open with what is left of it (Valor_Total less Valor_Pago): the summaries count that.</summary>
    <Fact>
    Public Sub Resumos_Contam_O_Que_Resta_Em_Aberto_De_Cada_Conta()
        Dim Contas = {New Financeiro_Contas With {.Pagar_Receber = "P", .Data_Vencimento = #12/22/2026#, .Valor_Total = 100D, .Valor_Pago = 30D},
                      New Financeiro_Contas With {.Pagar_Receber = "P", .Data_Vencimento = #12/22/2026#, .Valor_Total = 20D}}
        Assert.Equal(90D, Classe_Resumo_Contas_Pagar_Receber_Relatorio.Resumir(Contas, "R").Single().Pagar)
        Assert.Equal(90D, Classe_Financeiro_Geral_Relatorio.Resumo(Classe_Financeiro_Geral_Relatorio.Pagar, Contas, #12/22/2026#)(1).Valor)
    End Sub

End Class

Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Saldos_Bancarios_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Saldo_Da_Conta_E_Entradas_Menos_Saidas_Liberado_O_Conciliado()
        Dim Credito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito)
        Dim Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Debito)
        Dim Contas = {New Contas_Bancarias With {.Ordem = 1, .Nome = "BANCO A"}, New Contas_Bancarias With {.Ordem = 2, .Nome = "BANCO B"}}
        Dim Lancamentos = {New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem_Conta_Bancaria = 1, .Credito_Debito = Credito, .Valor = 100D, .Consolidado = True},
                           New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem_Conta_Bancaria = 1, .Credito_Debito = Debito, .Valor = 30D, .Consolidado = True},
                           New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem_Conta_Bancaria = 1, .Credito_Debito = Credito, .Valor = 50D},
                           New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem_Conta_Bancaria = 3, .Credito_Debito = Credito, .Valor = 999D}}

        Dim Saldos = Classe_Saldos_Bancarios_Relatorio.Saldos(Contas, Lancamentos)

        Assert.Equal({120D, 0D}, Saldos.Select(Function(S) S.Saldo))
        Assert.Equal(150D, Saldos(0).Creditos)
        Assert.Equal(30D, Saldos(0).Debitos)
        Assert.Equal(70D, Saldos(0).Saldo_Liberado)
        Assert.Equal(50D, Saldos(0).Saldo_Bloqueado)
    End Sub

End Class

Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Identificacao_Lancamentos_Bancarios_Testes

    <Fact>
    Public Sub Lancamentos_Identificados_Sao_Do_Cliente_E_Pagam_As_Contas_Mais_Antigas()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Lancamento As New Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 40, .Ordem_Conta_Bancaria = 3, .Valor = 130D, .Data_Emissao = New Date(2026, 6, 5)}
        Dim Nova As New Financeiro_Contas With {.Ordem = 2, .Valor_Total = 100D, .Data_Vencimento = New Date(2026, 6, 30), .Situacao = Aberto}
        Dim Antiga As New Financeiro_Contas With {.Ordem = 1, .Valor_Total = 50D, .Valor_Pago = 10D, .Data_Vencimento = New Date(2026, 5, 30), .Situacao = Aberto}

        Classe_Financeiro_Conta_Bancaria_Identificacao_V2.Identificar({Lancamento}, {Nova, Antiga}, 7)

        Assert.Equal(7, Lancamento.Ordem_Cli_For)
        Assert.Equal(50D, Antiga.Valor_Pago)
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada), Antiga.Situacao)
        Assert.Equal(New Date(2026, 6, 5), Antiga.Data_Pagamento.Value)
        Assert.Equal({40, 3}, {Antiga.Ordem_Lancamento_Bancario, Antiga.Ordem_Conta_Bancaria})
        Assert.Equal(90D, Nova.Valor_Pago)
        Assert.Equal(Aberto, Nova.Situacao)
        Assert.Equal(40, Nova.Ordem_Lancamento_Bancario)
    End Sub

End Class

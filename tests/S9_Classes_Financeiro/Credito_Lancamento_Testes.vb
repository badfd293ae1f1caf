Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Credito_Lancamento_Testes

    <Fact>
    Public Sub Retirada_Quita_Os_Creditos_Mais_Antigos_E_Nao_Passa_Do_Saldo()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Antigo As New Financeiro_Contas With {.Ordem = 1, .Valor_Total = 50D, .Valor_Pago = 10D, .Situacao = Aberto}
        Dim Novo As New Financeiro_Contas With {.Ordem = 2, .Valor_Total = 100D, .Situacao = Aberto}
        Dim Abertas As New List(Of Financeiro_Contas) From {Antigo, Novo}

        Assert.Equal("Valor", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Financeiro_Credito_Lancamento.Retirar_Credito(Abertas, 150D, Date.Today)).Nome_Campo)

        Dim Primeira = Classe_Financeiro_Credito_Lancamento.Retirar_Credito(Abertas, 60D, New Date(2026, 6, 1))
        Assert.Same(Antigo, Primeira)
        Assert.Equal(50D, Antigo.Valor_Pago)
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada), Antigo.Situacao)
        Assert.Equal(20D, Novo.Valor_Pago)
        Assert.Equal(Aberto, Novo.Situacao)
    End Sub

End Class

Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Pontos_Lancamento_Testes

    <Fact>
    Public Sub Retirada_Nao_Passa_Do_Saldo()
        Assert.Equal("Valor", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Financeiro_Pontos_Lancamento.Pontos_Lancamento("-", 80D, 50D)).Nome_Campo)
        Assert.Equal(-50D, Classe_Financeiro_Pontos_Lancamento.Pontos_Lancamento("-", 50D, 50D))
        Assert.Equal(80D, Classe_Financeiro_Pontos_Lancamento.Pontos_Lancamento("+", 80D, 0D))
    End Sub

    <Fact>
    Public Sub Saldo_Soma_E_Perde_Os_Pontos_Vencidos_Depois_Das_Retiradas()
        Dim Inicio As New Date(2026, 1, 1)
        Dim Lancamentos As New List(Of Fidelidade_Pontos) From {
            New Fidelidade_Pontos With {.Ordem = 1, .Data = Inicio, .Pontos = 100D},
            New Fidelidade_Pontos With {.Ordem = 2, .Data = Inicio.AddDays(10), .Pontos = -30D},
            New Fidelidade_Pontos With {.Ordem = 3, .Data = Inicio.AddDays(20), .Pontos = 50D}}

        Assert.Equal(120D, Classe_Financeiro_Pontos_Lancamento.Saldo(Lancamentos, 0D, Inicio.AddDays(35)))
        Assert.Equal(120D, Classe_Financeiro_Pontos_Lancamento.Saldo(Lancamentos, 30D, Inicio.AddDays(30)))
        Assert.Equal(50D, Classe_Financeiro_Pontos_Lancamento.Saldo(Lancamentos, 30D, Inicio.AddDays(35)))
    End Sub

End Class

Imports S9_Classes
Imports Xunit

Public Class Cli_For_Informacoes_Testes

    ''' <summary>The information screen's tab account tab lists the customer's account-book receivables: all, not received or to receive.</summary>
    <Fact>
    Public Sub Conta_Cliente_Le_As_Contas_Do_Caderno_Pela_Situacao()
        Dim Comandos = Consultas_Traduzidas_Testes.Comandos(Sub()
                                                             Dim Informacoes As New Classe_Cli_For_Informacoes
                                                             For Tipo = 0 To 2
                                                                 Informacoes.Pesquisar_Conta_Caderno(Tipo)
                                                             Next
                                                         End Sub)
        Dim Lidas = Comandos.Where(Function(Sql) Sql.Contains("FROM [dbo].[Financeiro_Contas]")).ToList()

        Assert.Equal(3, Lidas.Count)
        ' All, those not received (the situation is not the received one), those to receive (it is the open one).
        Assert.DoesNotContain("[Extent1].[Situacao] =", Lidas(0))
        Assert.Contains("NOT (([Extent1].[Situacao] = @p__linq__", Lidas(1))
        Assert.Contains("AND (([Extent1].[Situacao] = @p__linq__", Lidas(2))
    End Sub

End Class

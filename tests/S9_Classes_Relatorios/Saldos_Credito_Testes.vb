Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Saldos_Credito_Testes

    <Fact>
    Public Sub Saldo_De_Credito_E_O_Que_Falta_Usar_Das_Contas_Por_Cliente_Sem_Os_Zerados()
        Dim Ana As New Cli_For With {.Ordem = 1, .Codigo = "1", .Nome = "ANA"}
        Dim Bia As New Cli_For With {.Ordem = 2, .Codigo = "2", .Nome = "BIA"}
        ' The account 1 is named by two credit entries (the credit and a part used of it): it counts once.
        Dim Creditos = {Tuple.Create(Ana, New Financeiro_Contas With {.Ordem = 1, .Valor_Total = 50D, .Valor_Pago = 20D}),
                        Tuple.Create(Bia, New Financeiro_Contas With {.Ordem = 2, .Valor_Total = 100D}),
                        Tuple.Create(Ana, New Financeiro_Contas With {.Ordem = 3, .Valor_Total = 10D}),
                        Tuple.Create(Ana, New Financeiro_Contas With {.Ordem = 1, .Valor_Total = 50D, .Valor_Pago = 20D}),
                        Tuple.Create(New Cli_For With {.Ordem = 3, .Nome = "CAIO"}, New Financeiro_Contas With {.Ordem = 4, .Valor_Total = 5D, .Valor_Pago = 5D})}

        Dim Saldos = Classe_Saldos_Creditos_Relatorio.Saldos(Creditos)

        Assert.Equal({"BIA", "ANA"}, Saldos.Select(Function(S) S.Nome))
        Assert.Equal({100D, 40D}, Saldos.Select(Function(S) S.Saldo))
        Assert.Equal({1, 2}, Saldos.Select(Function(S) S.Creditos))
        Assert.Equal({"ANA", "BIA"}, Classe_Saldos_Creditos_Relatorio.Saldos(Creditos, "Nome").Select(Function(S) S.Nome))
    End Sub

End Class

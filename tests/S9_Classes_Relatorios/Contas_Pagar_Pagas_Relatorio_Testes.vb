Imports S9_Classes
Imports Xunit

Public Class Contas_Pagar_Pagas_Relatorio_Testes

    <Fact>
    Public Sub Sintetico_Soma_As_Contas_De_Cada_Fornecedor_Pela_Ordem_Do_Nome()
        Dim Contas = {New Linha_Conta_Pagar_Paga With {.Fornecedor = "2 - BETA", .Valor = 100D, .Valor_Pago = 40D, .Contas = 1},
                      New Linha_Conta_Pagar_Paga With {.Fornecedor = "1 - ALFA", .Valor = 30D, .Contas = 1},
                      New Linha_Conta_Pagar_Paga With {.Fornecedor = "2 - BETA", .Valor = 50D, .Valor_Pago = 50D, .Contas = 1}}

        Dim Linhas = Classe_Contas_Pagar_Pagas_Relatorios.Por_Fornecedor(Contas)

        Assert.Equal({"1 - ALFA", "2 - BETA"}, Linhas.Select(Function(L) L.Fornecedor))
        Assert.Equal({1, 2}, Linhas.Select(Function(L) L.Contas))
        Assert.Equal({30D, 150D}, Linhas.Select(Function(L) L.Valor))
        Assert.Equal({0D, 90D}, Linhas.Select(Function(L) L.Valor_Pago))
    End Sub

End Class

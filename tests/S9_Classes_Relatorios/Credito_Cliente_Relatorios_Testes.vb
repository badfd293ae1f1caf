Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Credito_Cliente_Relatorios_Testes

    <Fact>
    Public Sub Creditos_De_Clientes_Sao_Contas_A_Pagar_E_Mostram_O_Que_Resta_Por_Pessoa()
        Assert.Equal(Pagar_Receber.Pagar, Classe_Credito_Cliente_Relatorio.Tipo_Conta(Tela_De_Origem.Relatorio_Credito_Cliente_Faturado))
        Assert.Equal(Pagar_Receber.Receber, Classe_Credito_Cliente_Relatorio.Tipo_Conta(Tela_De_Origem.Entradas))

        Dim Beto As New Cli_For With {.Codigo = "2", .Nome = "BETO"}, Ana As New Cli_For With {.Codigo = "1", .Nome = "ANA"}
        Dim Credito_Beto As New Financeiro_Contas With {.Ordem = 1, .Data_Emissao = #3/2/2026#, .Valor_Total = 50D, .Valor_Pago = 20D}
        ' Beto's credit was used by two movements: it is read once for each, and listed once.
        Dim Linhas = Classe_Credito_Cliente_Relatorio.Montar_Linhas({Tuple.Create(Beto, Credito_Beto), Tuple.Create(Beto, Credito_Beto),
                                                                     Tuple.Create(Ana, New Financeiro_Contas With {.Ordem = 2, .Data_Emissao = #3/5/2026#, .Valor_Total = 30D}),
                                                                     Tuple.Create(Ana, New Financeiro_Contas With {.Ordem = 3, .Data_Emissao = #3/1/2026#, .Valor_Total = 10D, .Valor_Pago = 10D})})
        Assert.Equal({"ANA", "ANA", "BETO"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({0D, 30D, 30D}, Linhas.Select(Function(L) L.Saldo))
    End Sub

End Class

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
        Dim Linhas = Classe_Credito_Cliente_Relatorio.Montar_Linhas({Tuple.Create(Beto, New Financeiro_Contas With {.Data_Emissao = #3/2/2026#, .Valor_Total = 50D, .Valor_Pago = 20D}),
                                                                     Tuple.Create(Ana, New Financeiro_Contas With {.Data_Emissao = #3/5/2026#, .Valor_Total = 30D}),
                                                                     Tuple.Create(Ana, New Financeiro_Contas With {.Data_Emissao = #3/1/2026#, .Valor_Total = 10D, .Valor_Pago = 10D})})
        Assert.Equal({"ANA", "ANA", "BETO"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({0D, 30D, 30D}, Linhas.Select(Function(L) L.Saldo))
    End Sub

End Class

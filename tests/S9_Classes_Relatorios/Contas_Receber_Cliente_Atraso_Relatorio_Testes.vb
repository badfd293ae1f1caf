Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Contas_Receber_Cliente_Atraso_Relatorio_Testes

    Private Shared Function Codigo(Valor As System.Enum) As String
        Return Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
    End Function

    <Fact>
    Public Sub Lista_As_Contas_Vencidas_Do_Periodo_Por_Cliente_Com_Dias_De_Atraso()
        Dim Receber = Codigo(Pagar_Receber.Receber), Aberto = Codigo(Situacao_Conta.Em_Aberto)
        Dim Conta = Function(Ordem As Integer, Cliente As Integer, Situacao As String, Vencimento As Date, Valor As Decimal) _
                        New Financeiro_Contas With {.Ordem = Ordem, .Ordem_Cli_For = Cliente, .Ordem_Filial = 1, .Pagar_Receber = Receber, .Situacao = Situacao,
                                                    .Data_Vencimento = Vencimento, .Valor_Total = Valor, .Descricao = "Conta " & Ordem}
        Dim Contas = {Conta(1, 10, Aberto, #3/5/2026#, 100D),
                      Conta(2, 10, Aberto, #3/12/2026#, 40D),
                      Conta(3, 20, Aberto, #3/8/2026#, 60D),
                      Conta(4, 10, Codigo(Situacao_Conta.Efetivada), #3/6/2026#, 80D),
                      Conta(5, 20, Aberto, #3/20/2026#, 25D),
                      Conta(6, 20, Aberto, #2/20/2026#, 15D)}.AsQueryable()
        Dim Clientes = {New Cli_For With {.Ordem = 10, .Ordem_Classe = 3}, New Cli_For With {.Ordem = 20, .Ordem_Classe = 4}}.AsQueryable()
        Dim Hoje = #3/15/2026#
        Dim Atraso As New Classe_Contas_Receber_Cliente_Atraso_Relatorio With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#}
        Atraso.Detalhe_Filial.Desabilita_Buscas = True
        Atraso.Detalhe_Filial.Valor_Salvar = 1

        Dim Linhas = Classe_Contas_Receber_Cliente_Atraso_Relatorio.Montar_Linhas(Atraso.Monta_Query(Contas, Clientes, Hoje),
                                                                                   New Dictionary(Of Integer, String) From {{10, "A"}, {20, "B"}}, Hoje)
        Assert.Equal({"A", "A", "B"}, Linhas.Select(Function(L) L.Cliente).ToArray())
        Assert.Equal({10, 3, 7}, Linhas.Select(Function(L) L.Dias_Atraso).ToArray())
        Assert.Equal({140D, 60D}, Classe_Contas_Receber_Cliente_Atraso_Relatorio.Montar_Cartas(Linhas, "Prezado cliente").Select(Function(C) C.Total).ToArray())

        Atraso.Detalhe_Classe_Cliente.Desabilita_Buscas = True
        Atraso.Detalhe_Classe_Cliente.Valor_Salvar = 4
        Assert.Equal({3}, Atraso.Monta_Query(Contas, Clientes, Hoje).Select(Function(C) C.Ordem).ToArray())
    End Sub

End Class

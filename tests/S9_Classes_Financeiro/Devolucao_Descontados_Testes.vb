Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Devolucao_Descontados_Testes

    <Fact>
    Public Sub Titulo_Devolvido_Volta_A_Ser_Cobrado_Do_Devedor_Com_Juros_E_Tarifas()
        Dim Codigo = Function(Valor As System.Enum) Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
        Dim Titulos As New List(Of Financeiro_Contas) From {
            New Financeiro_Contas With {.Ordem = 11, .Ordem_Cli_For = 7, .Ordem_Filial = 1, .Ordem_Plano_Contas3 = 4, .Valor_Total = 100D, .Descricao = "Fatura 1",
                                        .Situacao = Codigo(Situacao_Conta.Aberto_Descontado), .Ordem_Fornecedor_Custodia_Desconto = 90},
            New Financeiro_Contas With {.Ordem = 12, .Ordem_Cli_For = 8, .Ordem_Filial = 1, .Valor_Total = 300D, .Situacao = Codigo(Situacao_Conta.Aberto_Descontado)}}

        Dim Reabertas = Classe_Financeiro_Contas_Manutencao_Devolucoes_Descontados_v2.Devolver_Titulos(Titulos, 8D, 4D, New Date(2026, 6, 20), "", Tela_De_Origem.Devolucao_Recebimento, 40)

        Assert.All(Titulos, Sub(T) Assert.Equal(Codigo(Situacao_Conta.Devolvido), T.Situacao))
        Assert.Equal({7, 8}, Reabertas.Select(Function(C) C.Ordem_Cli_For))
        Assert.Equal({11, 12}, Reabertas.Select(Function(C) C.Ordem_Financeiro_Relacao))
        Assert.Equal({2D, 6D}, Reabertas.Select(Function(C) C.Valor_Juros))
        Assert.Equal({1D, 3D}, Reabertas.Select(Function(C) C.Valor_Taxa))
        Assert.Equal({103D, 309D}, Reabertas.Select(Function(C) C.Valor_Total))
        Assert.All(Reabertas, Sub(C)
                                  Assert.Equal({Codigo(Pagar_Receber.Receber), Codigo(Situacao_Conta.Em_Aberto)}, {C.Pagar_Receber, C.Situacao})
                                  Assert.Equal(New Date(2026, 6, 20), C.Data_Vencimento.Value)
                                  Assert.Equal(40, C.Ordem_Formas_Recebimento_Pagamento_Origem)
                              End Sub)
        Assert.Equal({"Fatura 1", 4}, {CObj(Reabertas(0).Descricao), CObj(Reabertas(0).Ordem_Plano_Contas3)})
    End Sub

    ''' <summary>
    ''' A discounted title written off (its debtor paid the bank) keeps DESCONTADO with its payment date: the search of
    ''' the return and of the write-off (Descontado ticked) leaves it out; only Descontado Baixado finds it.
    ''' </summary>
    <Fact>
    Public Sub Titulo_Descontado_Baixado_Nao_Volta_A_Devolucao_Nem_A_Baixa()
        Dim Descontado = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.DESCONTADO)
        Dim Titulos = {New Financeiro_Contas With {.Ordem = 1, .Situacao = Descontado, .Valor_Total = 150D, .Data_Pagamento = #5/4/2026#},
                       New Financeiro_Contas With {.Ordem = 2, .Situacao = Descontado, .Valor_Total = 90D}}.AsQueryable()

        Assert.Equal({2}, (New Classe_Financeiro_Contas_Filtros_v2 With {.Situacao_Descontado = True}).Aplicar(Titulos).Select(Function(C) C.Ordem))
        Assert.Equal({1}, (New Classe_Financeiro_Contas_Filtros_v2 With {.Situacao_Descontado_Baixado = True}).Aplicar(Titulos).Select(Function(C) C.Ordem))
    End Sub

End Class

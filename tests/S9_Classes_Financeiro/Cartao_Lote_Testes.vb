Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cartao_Lote_Testes

    <Fact>
    Public Sub Lote_Junta_Os_Cartoes_Numa_Conta_Com_Os_Totais_Bruto_E_De_Taxas()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Cartoes As New List(Of Financeiro_Contas) From {
            New Financeiro_Contas With {.Ordem = 1, .Ordem_Administradora_Cartao = 4, .Ordem_Filial = 2, .Valor_Total = 100D, .Valor_Taxa = 3.5D, .Data_Vencimento = New Date(2026, 7, 1), .Situacao = Aberto},
            New Financeiro_Contas With {.Ordem = 2, .Ordem_Administradora_Cartao = 4, .Ordem_Filial = 2, .Valor_Total = 60D, .Valor_Taxa = 2.1D, .Data_Vencimento = New Date(2026, 7, 15), .Situacao = Aberto}}

        Dim Lote = Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2.Juntar_Lote(Cartoes, "JUNHO", New Date(2026, 6, 20), Tela_De_Origem.Cartao)

        Assert.Equal({160D, 5.6D}, {Lote.Valor_Total, Lote.Valor_Taxa})
        Assert.Equal({4, 2}, {Lote.Ordem_Administradora_Cartao, Lote.Ordem_Filial})
        Assert.Equal(New Date(2026, 7, 15), Lote.Data_Vencimento.Value)
        Assert.Equal({Aberto, "JUNHO"}, {Lote.Situacao, Lote.Lote_Cartao})
        Assert.All(Cartoes, Sub(C)
                                Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada), C.Situacao)
                                Assert.Equal({C.Valor_Total, C.Valor_Total}, {C.Valor_Pago, C.Valor_Total_Cobrado})
                                Assert.Equal("JUNHO", C.Lote_Cartao)
                            End Sub)

        Cartoes(1).Ordem_Administradora_Cartao = 5
        Assert.Equal("Cartões", Assert.Throws(Of Campo_Incorreto)(Function() Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2.Juntar_Lote(Cartoes, "X", Date.Today, Tela_De_Origem.Cartao)).Nome_Campo)
    End Sub

End Class

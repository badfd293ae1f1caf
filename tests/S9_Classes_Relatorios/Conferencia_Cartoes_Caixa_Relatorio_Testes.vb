Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Conferencia_Cartoes_Caixa_Relatorio_Testes

    Private Shared Function Codigo(Valor As System.Enum) As String
        Return Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
    End Function

    <Fact>
    Public Sub Lista_Os_Cartoes_Em_Aberto_Do_Caixa_Por_Administradora_E_Os_Cheques_A_Parte()
        Dim Receber = Codigo(Pagar_Receber.Receber), Aberto = Codigo(Situacao_Conta.Em_Aberto)
        Dim Conta = Function(Ordem As Integer, Caixa As Integer, Tipo As Tipos_Conta, Situacao As String, Adm As Integer, Valor As Decimal) _
                        New Financeiro_Contas With {.Ordem = Ordem, .Ordem_Caixa = Caixa, .Pagar_Receber = Receber, .Tipo = Codigo(Tipo), .Situacao = Situacao,
                                                    .Ordem_Administradora_Cartao = Adm, .Valor_Total = Valor, .Data_Vencimento = #3/1/2026#}
        Dim Contas = {Conta(1, 7, Tipos_Conta.Cart_o_de_Cr_dito, Aberto, 2, 100D),
                      Conta(2, 7, Tipos_Conta.Cart_o_de_D_bito, Aberto, 1, 50D),
                      Conta(3, 7, Tipos_Conta.Cheque_A_Vista, Aberto, 0, 30D),
                      Conta(4, 8, Tipos_Conta.Cart_o_de_Cr_dito, Aberto, 2, 70D),
                      Conta(5, 7, Tipos_Conta.Cart_o_de_Cr_dito, Codigo(Situacao_Conta.Efetivada), 2, 90D)}.AsQueryable()
        Dim Conferencia As New Classe_Conferencia_Cartoes_Caixa_Relatorio(Tipo_Relacionamentos_Cheques_Caixa_Cartoes.Cartoes)
        Conferencia.Caixa.Detalhe_Filial.Desabilita_Buscas = True
        Conferencia.Caixa.Detalhe_Caixa.Desabilita_Buscas = True
        Conferencia.Caixa.Detalhe_Filial.Valor_Salvar = 1
        Assert.Equal("Caixa", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Conferencia.Validar()).Nome_Campo)
        Conferencia.Caixa.Detalhe_Caixa.Valor_Salvar = 7

        Assert.Equal({1, 2}, Conferencia.Monta_Query(Contas).Select(Function(C) C.Ordem).OrderBy(Function(O) O).ToArray())
        Conferencia.Tipo_Relatorio = Tipo_Relacionamentos_Cheques_Caixa_Cartoes.Caixa
        Dim Linhas = Classe_Conferencia_Cartoes_Caixa_Relatorio.Montar_Linhas(Conferencia.Monta_Query(Contas),
                                                                              New Dictionary(Of Integer, String) From {{1, "01 - Rede"}, {2, "02 - Cielo"}},
                                                                              New Dictionary(Of Integer, String))
        Assert.Equal({"01 - Rede", "02 - Cielo", Classe_Conferencia_Cartoes_Caixa_Relatorio.Grupo_Cheques}, Linhas.Select(Function(L) L.Grupo).ToArray())
        Assert.Equal({50D, 100D, 30D}, Linhas.Select(Function(L) L.Valor_Total).ToArray())
    End Sub

End Class

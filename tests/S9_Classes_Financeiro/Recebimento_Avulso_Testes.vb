Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Recebimento_Avulso_Testes

    <Fact>
    Public Sub Recebe_A_Venda_Pendente_Da_Sequencia_Na_Filial()
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Operacao.Saida))
        Dim Venda = Function(Ordem As Integer, Filial As Integer, Financeiro As Boolean) _
                        New View_Movimento_Pesquisa With {.Ordem_Movimento = Ordem, .Sequencia = 15, .Ordem_Filial = Filial, .Entrada_Saida = Saida,
                                                          .Estoque_Efetivado = True, .Financeiro_Efetivado = Financeiro}
        Dim Movimentos = {Venda(1, 1, True), Venda(2, 2, False), Venda(3, 1, False)}.AsQueryable()
        Assert.Equal(3, Classe_Formas_Recebimento_Pagamento_v2.Movimento_Primario(Movimentos, 15, 1))
        Assert.Equal(0, Classe_Formas_Recebimento_Pagamento_v2.Movimento_Primario(Movimentos, 16, 1))
    End Sub

End Class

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

    ''' <summary>
    ''' The sale 15 received at the cashier leaves the pending list: with the movement, the receipt marks its search row
    ''' (which the list and the movement searches read) effected in the finance.
    ''' </summary>
    <Fact>
    Public Sub Venda_Recebida_No_Caixa_Tem_A_Linha_De_Pesquisa_Efetivada_No_Financeiro()
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Operacao.Saida))
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Movimento", {New Movimento With {.Ordem = 5, .Sequencia = 15, .Ordem_Filial = 3, .Entrada_Saida = Saida, .Efetivado_Estoque = True}}},
            {"View_Movimento_Pesquisa", {New View_Movimento_Pesquisa With {.Ordem = 5, .Ordem_Movimento = 5, .Sequencia = 15, .Ordem_Filial = 3, .Entrada_Saida = Saida, .Estoque_Efetivado = True}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Recebimento As New Classe_Formas_Recebimento_Pagamento_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber,
                                                                             S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Movimento, 0, 3, 12.5D)
                Recebimento.Sequencia_Movimento_Primario = 15
                Recebimento.Linha.Dinheiro_Valor = 12.5D
                Recebimento.Receber_Parcela()
            End Sub, Linhas)

        Dim Marcada = Servidor.Comandos.FindIndex(Function(C) C.StartsWith("UPDATE [dbo].[View_Movimento_Pesquisa]"))
        Assert.Contains("[Financeiro_Efetivado] = @0", Servidor.Comandos(Marcada))
        Assert.Equal(True, Servidor.Valores(Marcada)("@0"))
    End Sub

End Class

Imports S9_Classes
Imports Xunit

Public Class Pedidos_Entrada_Relatorio_Testes

    Private Shared ReadOnly Itens As Linha_Pedido_Entrada() = {
        New Linha_Pedido_Entrada With {.Sequencia = 1, .Produto = "PREGO", .Quantidade = 10D, .Saldo = 10D, .Total = 20D},
        New Linha_Pedido_Entrada With {.Sequencia = 1, .Produto = "ARAME", .Quantidade = 5D, .Saldo = 2D, .Total = 15D},
        New Linha_Pedido_Entrada With {.Sequencia = 2, .Produto = "CABO", .Quantidade = 1D, .Total = 9D, .Recebido = True},
        New Linha_Pedido_Entrada With {.Sequencia = 3, .Produto = "TELHA", .Quantidade = 4D, .Saldo = 4D, .Total = 40D, .Cancelado = True}}

    <Fact>
    Public Sub Lista_Os_Pedidos_Da_Situacao_Escolhida()
        Assert.Equal({"PREGO", "ARAME"}, Classe_Pedidos_Entrada_Relatorio.Pedidos(Itens, Tipo_Pedidos_Entrada_Relatorio.Pendentes, False).Select(Function(L) L.Produto))
        Assert.Equal({"CABO"}, Classe_Pedidos_Entrada_Relatorio.Pedidos(Itens, Tipo_Pedidos_Entrada_Relatorio.Recebidos, False).Select(Function(L) L.Produto))
        Assert.Equal(4, Classe_Pedidos_Entrada_Relatorio.Pedidos(Itens, Tipo_Pedidos_Entrada_Relatorio.Todos, False).Count)
    End Sub

    <Fact>
    Public Sub Sintetico_Soma_Cada_Pedido_Numa_Linha()
        Dim Pedido = Classe_Pedidos_Entrada_Relatorio.Pedidos(Itens, Tipo_Pedidos_Entrada_Relatorio.Pendentes, True).Single()
        Assert.Equal({15D, 12D, 35D}, {Pedido.Quantidade, Pedido.Saldo, Pedido.Total})
    End Sub

    ''' <summary>
    ''' A purchase order's save writes no balance in its items: an order not received, typed or confirmed (its stock effected),
    ''' has all of it still to receive; an order undone by the entry its goods came in by is received. Both kinds on one report.
    ''' </summary>
    <Fact>
    Public Sub Pedido_Nao_Recebido_Tem_A_Receber_Toda_A_Quantidade()
        Dim Relatorio As New Classe_Pedidos_Entrada_Relatorio
        Relatorio.Detalhe_Data_Inicio.Valor_Salvar = #12/1/2026#
        Relatorio.Detalhe_Data_Fim.Valor_Salvar = #12/22/2026#
        Dim Pedido = Function(Sequencia As Integer, Efetivado As Boolean, Desefetivado As Boolean) New With {
            .Sequencia = Sequencia, .Data = CType(#12/20/2026#, Date?), .Fornecedor_Nome = "F1", .Codigo = "P1", .Nome = "P1", .Codigo1 = "P1", .Nome1 = "P1",
            .Quantidade = 30D, .Saldo = 0D, .Preco_Unitario = 2D, .Estoque_Efetivado = Efetivado, .Desefetivado = Desefetivado,
            .Cod_Fornec1 = "", .Cod_Fornec2 = "", .Cod_Fornec3 = "", .Cod_Fornec4 = "", .Cod_Fornec5 = "", .Cod_Fornec6 = ""}
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Movimento JOIN", {Pedido(7, False, False), Pedido(9, True, False), Pedido(10, False, True)}}}
        Consultas_Traduzidas_Testes.Servidor(AddressOf Relatorio.Pesquisar_Pedidos, Linhas)
        Assert.Equal({"7: 30", "9: 30"}, Relatorio.Lista.Select(Function(L) L.Sequencia & ": " & L.Saldo))
        Relatorio.Detalhe_Tipo.Valor_Salvar = CInt(Tipo_Pedidos_Entrada_Relatorio.Recebidos)
        Consultas_Traduzidas_Testes.Servidor(AddressOf Relatorio.Pesquisar_Pedidos, Linhas)
        Assert.Equal({"10: 0"}, Relatorio.Lista.Select(Function(L) L.Sequencia & ": " & L.Saldo))
    End Sub

End Class

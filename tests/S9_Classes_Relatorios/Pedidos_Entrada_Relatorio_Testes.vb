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

End Class

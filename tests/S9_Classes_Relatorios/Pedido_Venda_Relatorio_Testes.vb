Imports S9_Classes
Imports Xunit

Public Class Pedido_Venda_Relatorio_Testes

    <Fact>
    Public Sub Situacao_Pelo_Estoque_E_Uma_Linha_Por_Pedido()
        Assert.Equal(Classe_Pedido_Venda_Relatorio.Situacoes.Cancelados, Classe_Pedido_Venda_Relatorio.Situacao_Pedido(True, True))
        Assert.Equal(Classe_Pedido_Venda_Relatorio.Situacoes.Entregues, Classe_Pedido_Venda_Relatorio.Situacao_Pedido(True, False))
        Assert.Equal(Classe_Pedido_Venda_Relatorio.Situacoes.Abertos, Classe_Pedido_Venda_Relatorio.Situacao_Pedido(False, False))

        Dim Itens = {New Linha_Pedido_Venda_Relatorio With {.Pedido = 5, .Quantidade = 2D, .Saldo = 1D, .Valor = 40D},
                     New Linha_Pedido_Venda_Relatorio With {.Pedido = 5, .Quantidade = 3D, .Saldo = 3D, .Valor = 60D},
                     New Linha_Pedido_Venda_Relatorio With {.Pedido = 6, .Quantidade = 1D, .Saldo = 0D, .Valor = 9D}}
        Dim Pedidos = Classe_Pedido_Venda_Relatorio.Por_Pedido(Itens)
        Assert.Equal({5, 6}, Pedidos.Select(Function(P) P.Pedido))
        Assert.Equal({5D, 1D}, Pedidos.Select(Function(P) P.Quantidade))
        Assert.Equal({4D, 0D}, Pedidos.Select(Function(P) P.Saldo))
        Assert.Equal({100D, 9D}, Pedidos.Select(Function(P) P.Valor))
    End Sub

    ''' <summary>
    ''' An order nothing was delivered of keeps no balance in its items (only a delivery writes it): all of it is still to deliver.
    ''' A confirmed order (its stock effected, as a delivery asks) is open until its last delivery.
    ''' </summary>
    <Fact>
    Public Sub Pedido_Sem_Entrega_Tem_A_Entregar_Toda_A_Quantidade()
        Dim Item = Function(Pedido As Integer, Codigo As String, Quantidade As Decimal, Saldo As Decimal) New With {
                       .Ordem = Pedido, .Sequencia = Pedido, .Data = CType(#12/20/2026#, Date?), .Codigo = "C1", .Nome = "ANA",
                       .Estoque_Efetivado = True, .Desefetivado = False, .Numero_Linha = 1, .Codigo1 = Codigo, .Nome1 = Codigo,
                       .Quantidade = Quantidade, .Saldo = Saldo, .Preco_Total_Com_Desconto = 15D}
        Dim Relatorio As New Classe_Pedido_Venda_Relatorio With {.Data_Inicial = #12/1/2026#, .Data_Final = #12/22/2026#}
        Consultas_Traduzidas_Testes.Servidor(AddressOf Relatorio.Pesquisar_Pedido_Venda, New Dictionary(Of String, IEnumerable) From {
            {"Movimento JOIN", {Item(7, "P1", 4D, 0D), Item(7, "P2", 1D, 0D), Item(8, "P1", 4D, 3D), Item(8, "P2", 1D, 1D)}}})
        Assert.Equal({4D, 1D, 3D, 1D}, Relatorio.Lista.Select(Function(L) L.Saldo))
    End Sub

End Class

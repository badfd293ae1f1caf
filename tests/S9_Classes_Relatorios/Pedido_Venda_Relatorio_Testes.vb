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

End Class

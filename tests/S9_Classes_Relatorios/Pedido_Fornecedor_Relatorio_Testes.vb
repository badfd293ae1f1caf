Imports S9_Classes
Imports Xunit

Public Class Pedido_Fornecedor_Relatorio_Testes

    <Fact>
    Public Sub Codigo_Do_Fornecedor_Substitui_O_Do_Produto_Quando_Existe()
        Dim Codigos = {"F-1", "", Nothing, "F-4", "", ""}
        Assert.Equal({"F-1", "100", "F-4", "100"}, {Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso("100", Codigos, 1),
                                                     Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso("100", Codigos, 2),
                                                     Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso("100", Codigos, 4),
                                                     Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso("100", Codigos, 0)})
    End Sub

    ''' <summary>
    ''' A purchase order typed or confirmed (its stock effected) and not received is among the supplier's open orders: only
    ''' an order undone (received) is left out.
    ''' </summary>
    <Fact>
    Public Sub Pedido_Confirmado_E_Nao_Recebido_Segue_Aberto_Do_Fornecedor()
        Dim Consultas = Consultas_Traduzidas_Testes.Comandos(
            Sub()
                Dim Relatorio As New Classe_Pedido_Fornecedor_Relatorio()
                Relatorio.Detalhe_Fornecedor.Valor_Salvar = 4
                Relatorio.Pesquisar_Pedido_Fornecedor()
            End Sub)
        Dim Lidos = Consultas.Single(Function(C) C.Contains("[Cod_Fornec1]"))
        Dim Filtro = Lidos.Substring(Lidos.IndexOf("WHERE"))
        Assert.Contains("[Desefetivado]", Filtro)
        Assert.DoesNotContain("[Estoque_Efetivado]", Filtro)
    End Sub

    ''' <summary>
    ''' A purchase order's save writes no balance in its items: each open order of the supplier (typed, confirmed, or the copy
    ''' a partial receipt leaves) has its whole quantity still to receive; the next supplier's search replaces the list.
    ''' </summary>
    <Fact>
    Public Sub Pedido_Aberto_Tem_A_Receber_Toda_A_Quantidade()
        Dim Relatorio As New Classe_Pedido_Fornecedor_Relatorio
        Dim Pedido = Function(Sequencia As Integer, Quantidade As Decimal) New With {
            .Sequencia = Sequencia, .Data = CType(#12/20/2026#, Date?), .Ordem = 1, .Codigo = "P1", .Nome = "P1", .Quantidade = Quantidade,
            .Preco_Unitario = 2D, .Cod_Fornec1 = "", .Cod_Fornec2 = "", .Cod_Fornec3 = "", .Cod_Fornec4 = "", .Cod_Fornec5 = "", .Cod_Fornec6 = ""}
        Dim Pesquisar = Function(Fornecedor As Integer, Pedidos As IEnumerable)
                            Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                     Relatorio.Detalhe_Fornecedor.Valor_Salvar = Fornecedor
                                                                     Relatorio.Pesquisar_Pedido_Fornecedor()
                                                                 End Sub, New Dictionary(Of String, IEnumerable) From {{"Movimento JOIN", Pedidos}})
                            Return Relatorio.Lista.Select(Function(L) L.Pedido & ": " & L.Quantidade & " " & L.Saldo)
                        End Function
        Assert.Equal({"7 de 20/12/2026: 10 10", "9 de 20/12/2026: 20 20", "11 de 20/12/2026: 18 18"}, Pesquisar(4, {Pedido(7, 10D), Pedido(9, 20D), Pedido(11, 18D)}))
        Assert.Equal({"12 de 20/12/2026: 5 5"}, Pesquisar(5, {Pedido(12, 5D)}))
    End Sub

End Class

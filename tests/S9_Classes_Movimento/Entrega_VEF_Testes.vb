Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Entrega_VEF_Testes

    Private Shared Function Codigo(Situacao As Situacao_VEF) As String
        Return CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao))
    End Function

    <Fact>
    Public Sub Entrega_Parcial_Soma_Ao_Entregue_E_Baixa_O_Que_Falta()
        Dim Item = New View_Movimento_Prod_Serv With {.Ordem = 1, .Codigo = "P1", .Quantidade = 5D}
        Dim Outro = New View_Movimento_Prod_Serv With {.Ordem = 2, .Codigo = "P2", .Quantidade = 2D, .Estoque_Efetivado = 1D}
        Dim Itens = {Item, Outro}

        Classe_Movimento_Prod_Serv_VEF.Registrar("", Itens, Item, 2D, True)

        Assert.Equal(2D, Item.Estoque_Efetivado)
        Assert.Equal(3D, Classe_Movimento_Prod_Serv_VEF.Falta_Entregar(Codigo(Situacao_VEF.Aberto), Item))
        Assert.Equal(1D, Classe_Movimento_Prod_Serv_VEF.Falta_Entregar(Codigo(Situacao_VEF.Aberto), Outro))
        Assert.Equal(Codigo(Situacao_VEF.Aberto), Classe_Movimento_Prod_Serv_VEF.Situacao_Final(Itens))
    End Sub

    <Fact>
    Public Sub Quantidade_Acima_Do_Que_Falta_E_Recusada()
        Dim Item = New View_Movimento_Prod_Serv With {.Ordem = 1, .Codigo = "P1", .Quantidade = 5D, .Estoque_Efetivado = 4D}

        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_Prod_Serv_VEF.Registrar("", {Item}, Item, 2D, True))
        Assert.Equal(4D, Item.Estoque_Efetivado)
    End Sub

    <Fact>
    Public Sub Venda_Sem_Nada_Entregue_E_Cancelada_E_Com_Entrega_E_Concluida()
        Dim Item = New View_Movimento_Prod_Serv With {.Ordem = 1, .Codigo = "P1", .Quantidade = 3D}
        Classe_Movimento_Prod_Serv_VEF.Registrar("", {Item}, Item, 3D, False)
        Assert.Equal(0D, Item.Estoque_Efetivado)
        Assert.Equal(Codigo(Situacao_VEF.Cancelado), Classe_Movimento_Prod_Serv_VEF.Situacao_Final({Item}))

        Dim Entregue = New View_Movimento_Prod_Serv With {.Ordem = 2, .Codigo = "P1", .Quantidade = 3D, .Estoque_Efetivado = 1D}
        Classe_Movimento_Prod_Serv_VEF.Registrar("", {Entregue}, Entregue, 2D, False)
        Assert.Equal(Codigo(Situacao_VEF.Concluido), Classe_Movimento_Prod_Serv_VEF.Situacao_Final({Entregue}))
    End Sub

    <Fact>
    Public Sub Entrega_Agrupada_Vai_Primeiro_Para_A_Venda_Mais_Antiga()
        Dim Antiga = New View_Movimento_Prod_Serv_Detalhe_Estoque With {.Ordem = 1, .Qtd_Falta_Entregar = 2D}
        Dim Nova = New View_Movimento_Prod_Serv_Detalhe_Estoque With {.Ordem = 2, .Qtd_Falta_Entregar = 4D}

        Dim Partes = Classe_Movimento_Prod_Serv_VEF.Distribuir(3D, {Antiga, Nova})

        Assert.Equal(2D, Partes(Antiga))
        Assert.Equal(1D, Partes(Nova))
    End Sub

    ''' <summary>A delivery refused (nothing typed) is not written and tells why, which the screen shows.</summary>
    <Fact>
    Public Sub Entrega_Recusada_Diz_O_Motivo()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Entrega As New Classe_Movimento_Prod_Serv_VEF(True)
                Assert.False(Entrega.Gravar(0))
                Assert.Equal("Informe a quantidade de ao menos um item.", Entrega.Mensagem_Erro)
            End Sub)
    End Sub

    ''' <summary>A future-delivery sale of P1 5 (stock 50) takes from the stock what was delivered of it: 48, then 45.</summary>
    <Fact>
    Public Sub Entrega_Parcial_Baixa_Do_Estoque_So_O_Entregue()
        Dim Movimentos As New List(Of Movimento) From {New Movimento With {.Ordem = 1, .Entrada_Saida = "E"}, New Movimento With {.Ordem = 2, .Entrada_Saida = "S"}}
        Dim Venda = New View_Movimento_Prod_Serv With {.Ordem = 2, .Ordem_Movimento = 2, .Ordem_Prod_Serv = 1, .Codigo = "P1", .Quantidade = 5D}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Ordem = 1, .Ordem_Movimento = 1, .Ordem_Prod_Serv = 1, .Quantidade = 50D, .Estoque_Efetivado = 50D}, Venda}
        Dim Estoque = Function() Classe_ProdServ_Estoque.Saldo(Itens.AsQueryable(), Movimentos.AsQueryable(), 1, 0)

        Classe_Movimento_Prod_Serv_VEF.Registrar("", {Venda}, Venda, 2D, True)
        Assert.Equal(48D, Estoque())
        Classe_Movimento_Prod_Serv_VEF.Registrar(Codigo(Situacao_VEF.Aberto), {Venda}, Venda, 3D, True)
        Assert.Equal(45D, Estoque())
    End Sub

    ''' <summary>
    ''' Stock 6 and a future-delivery sale of P1 5 with 2 delivered: the inventory report counts 4, as the item header does,
    ''' and the sale, raised to 7, has 6 for it (the 4 and its own 2 delivered), not 9.
    ''' </summary>
    <Fact>
    Public Sub Entrega_Parcial_Conta_No_Inventario_E_Na_Falta_De_Estoque_So_O_Entregue()
        Dim Movimentos As New List(Of Movimento) From {New Movimento With {.Ordem = 1, .Entrada_Saida = "E"}, New Movimento With {.Ordem = 2, .Entrada_Saida = "S"}}
        Dim Venda As New Movimento_Item_Saida With {.Quantidade = 5D}
        Venda.Linha_Banco_Dados.Ordem_Movimento = 2 : Venda.Linha_Banco_Dados.Ordem_Prod_Serv = 1 : Venda.Linha_Banco_Dados.Codigo = "P1"
        Venda.Linha_Banco_Dados.Estoque_Efetivado = 2D
        Dim Itens = {New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 1, .Quantidade = 6D, .Estoque_Efetivado = 6D}, Venda.Linha_Banco_Dados}

        Dim Estoque = Classe_Inventario_Relatorio.Saldos(Itens.AsQueryable(), Movimentos.AsQueryable(), 0, Nothing, False)(1)
        Assert.Equal(4D, Estoque)
        Venda.Quantidade = 7D
        Assert.Contains("há 6 e foram lançados 7", Classe_Movimento_Item.Mensagem_Sem_Estoque({Venda}, Function(Produto) Estoque))
    End Sub

End Class

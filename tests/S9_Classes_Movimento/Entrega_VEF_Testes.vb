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

    ''' <summary>
    ''' The delivery screen's controller delivers Quantidade of the item of sale 5 (customer 4), with the lots or serial
    ''' numbers Escolher picks on its line, through the exit operation of kind EVF of its settings; Series: the product's.
    ''' Depois: what is done next on the same server with the controller.
    ''' </summary>
    Private Shared Function Entregar(Item_Venda As View_Movimento_Prod_Serv, Quantidade As Decimal, Escolher As Action(Of View_Movimento_Prod_Serv_Detalhe_Estoque),
                                     Series As Prod_Serv_Serie(), Optional Depois As Action(Of Classe_Movimento_Prod_Serv_VEF) = Nothing) As Sem_Servidor
        Dim Venda As New Movimento With {.Ordem = 5, .Ordem_Cli_For = 4, .Entrada_Saida = "S"}
        Return Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Entrega As New Classe_Movimento_Prod_Serv_VEF(True)
                Dim Linha = Classe_Movimento_Prod_Serv_VEF.Nova_Linha(Venda, Item_Venda, "Cliente", "")
                Entrega.Lista.Add(Linha)
                Linha.Nova_Entrega = Quantidade
                Escolher(Linha)
                Assert.True(Entrega.Gravar(9), Entrega.Mensagem_Erro)
                Depois?.Invoke(Entrega)
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Configuracoes_Filtros", {New Configuracoes_Filtros With {.Tela = "ENTREGA_FUTURA", .Campo = "OPERACAO_PADRAO_SAIDA", .Valor = "7"}}},
                {"Operacoes", {New Operacoes With {.Ordem = 7, .Entrada_Saida = "S", .Tipo = "EVF"}}},
                {"Movimento", {Venda}}, {"View_Movimento_Prod_Serv", {Item_Venda}}, {"Prod_Serv_Serie", Series}})
    End Function

    ''' <summary>
    ''' A future-delivery sale of lot product 5 with L-01 x 5: the delivery of 2 with L-01 (its operation of kind EVF) takes them
    ''' from the lot (its lot counts its 2) though its item counts nothing (the sale's item counts what was delivered), and the
    ''' sale, written again with 2 delivered, does not count its L-01 x 5 again: the lot follows the product.
    ''' </summary>
    <Fact>
    Public Sub Lote_Entregue_Sai_Do_Estoque_Com_A_Entrega_E_O_Da_Venda_Nao_Conta()
        Dim Lote_Venda As New View_Movimento_Prod_Serv_Lote With {.Lote = "L-01", .Ordem_Prod_Serv_Lote = 9, .Quantidade_Itens = 5D}
        Dim Servidor = Entregar(New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 5, .Ordem_Prod_Serv = 5, .Codigo = "2001", .Tipo = "L", .Quantidade = 5D}, 2D,
                                Sub(Linha) Linha.Lista_Utilizados_Lotes.Add(New View_Movimento_Prod_Serv_Lote With {.Lote = "L-01", .Ordem_Prod_Serv_Lote = 9, .Quantidade_Itens = 2D}), {})
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda_Futura As New Classe_Movimento_Saida_Tela_Saida
                Venda_Futura.Nova_Linha()
                Venda_Futura.Controlador_Operacoes.Acha1_Movimento_Ordem(8)
                Dim Item = Venda_Futura.Controlador_Itens.Instanciar_Linha()
                Item.Linha_Banco_Dados.Ordem_Prod_Serv = 5
                Item.Quantidade = 5D
                Item.Linha_Banco_Dados.Estoque_Efetivado = 2D
                Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote.Add(Lote_Venda)
                Venda_Futura.Controlador_Itens.Lista_Adiciona_Linha(Item)
                Venda_Futura.Gravar()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Operacoes", {New Operacoes With {.Ordem = 8, .Entrada_Saida = "S", .Tipo = "8"}}}})

        Assert.Equal(2D, Servidor.Atualizada("View_Movimento_Prod_Serv")("@0"))
        Assert.Equal(0D, Servidor.Inserida("View_Movimento_Prod_Serv")("Estoque_Efetivado"))
        Assert.Equal(2D, Servidor.Inserida("View_Movimento_Prod_Serv_Lote")("Estoque_Efetivado"))
        Assert.Equal(0D, Lote_Venda.Estoque_Efetivado)
    End Sub

    ''' <summary>
    ''' A future-delivery sale of serial product 3: the delivery of 1 with S1 (its operation of kind EVF) takes S1 from the
    ''' stock (its serial counts one) and marks it taken, though its item counts nothing.
    ''' </summary>
    <Fact>
    Public Sub Serie_Entregue_Sai_Do_Estoque_Com_A_Entrega()
        Dim Servidor = Entregar(New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 5, .Ordem_Prod_Serv = 6, .Codigo = "3001", .Tipo = "S", .Quantidade = 3D}, 1D,
                                Sub(Linha) Linha.Lista_Utilizados_Series.Add(New View_Movimento_Prod_Serv_Serie With {.Serie = "S1", .Ordem_Prod_Serv_Serie = 21, .Ordem_Prod_Serv = 6}),
                                {New Prod_Serv_Serie With {.Ordem = 21, .Ordem_Prod_Serv = 6, .Serie = "S1", .Disponivel = True}})

        Assert.Equal(0D, Servidor.Inserida("View_Movimento_Prod_Serv")("Estoque_Efetivado"))
        Assert.Equal(1D, Servidor.Inserida("View_Movimento_Prod_Serv_Serie")("Estoque_Efetivado"))
        Assert.Contains(Servidor.Comandos, Function(C) C.StartsWith("UPDATE [dbo].[Prod_Serv_Serie]"))
        Assert.Equal(False, Servidor.Atualizada("Prod_Serv_Serie")("@0"))
    End Sub

    ''' <summary>
    ''' A future-delivery sale of serial product 3001 x 3 with S3 delivered: a second delivery, S4 and S5, deleted (its kind EVF)
    ''' gives the sale's item back its 2: 1 delivered and 2 to deliver again (the delivery screen offers them), the sale open.
    ''' </summary>
    <Fact>
    Public Sub Entrega_Apagada_Devolve_A_Venda_O_Que_Entregou()
        Dim Item_Venda = New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 5, .Ordem_Prod_Serv = 6, .Codigo = "3001", .Tipo = "S", .Quantidade = 3D, .Estoque_Efetivado = 1D, .Saldo = 2D}
        Dim Servidor = Entregar(Item_Venda, 2D, Sub(Linha)
                                                     Linha.Lista_Utilizados_Series.Add(New View_Movimento_Prod_Serv_Serie With {.Serie = "S4", .Ordem_Prod_Serv_Serie = 24, .Ordem_Prod_Serv = 6})
                                                     Linha.Lista_Utilizados_Series.Add(New View_Movimento_Prod_Serv_Serie With {.Serie = "S5", .Ordem_Prod_Serv_Serie = 25, .Ordem_Prod_Serv = 6})
                                                 End Sub, {},
                                Sub(Entrega)
                                    ' The server holds the sale's item as the delivery wrote it.
                                    Item_Venda.Estoque_Efetivado = 3D : Item_Venda.Saldo = 0D
                                    Entrega.Controlador_Movimento_Entrega_VEF.Apagar_Linha()
                                End Sub)

        Dim Item = Servidor.Valores(Servidor.Comandos.FindLastIndex(Function(C) C.StartsWith("UPDATE [dbo].[View_Movimento_Prod_Serv]")))
        Assert.Equal({1D, 2D}, {Item("@0"), Item("@1")})
        Dim Venda = Servidor.Valores(Servidor.Comandos.FindLastIndex(Function(C) C.StartsWith("UPDATE [dbo].[Movimento]")))
        Assert.Equal(Codigo(Situacao_VEF.Aberto), Venda("@0"))
    End Sub

End Class

Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Movimento_Saida_Testes

    <Fact>
    Public Sub Mensagem_Da_Cidade_Antes_Da_Do_Estado()
        Dim Mensagens = New List(Of Mensagem_Cidade_Estado) From {
            New Mensagem_Cidade_Estado With {.Tipo = "E", .Estado = "RJ", .Mensagem = "Estado"},
            New Mensagem_Cidade_Estado With {.Tipo = "C", .Estado = "RJ", .Cidade = "Niterói", .Mensagem = "Cidade"}}
        Assert.Equal("Cidade", Classe_Movimento.Mensagem_Da_Cidade(Mensagens, "NITERÓI "))
        Assert.Equal("Estado", Classe_Movimento.Mensagem_Da_Cidade(Mensagens, "Petrópolis"))
        Assert.Equal("", Classe_Movimento.Mensagem_Da_Cidade(Mensagens.Where(Function(M) M.Tipo = "C"), "Petrópolis"))
    End Sub

    <Fact>
    Public Sub Parcelas_Respeitam_O_Limite_E_O_Valor_Minimo()
        Dim Movimento As New Classe_Movimento_Saida_Tela_Saida(True)
        Dim Mensagem As String = Nothing
        Assert.True(Movimento.Valida_Limite_Parcelas(3, 3, 300D, 100D, Mensagem))
        Assert.False(Movimento.Valida_Limite_Parcelas(4, 3, 300D, 0D, Mensagem))
        Assert.Contains("3", Mensagem)
        Assert.False(Movimento.Valida_Limite_Parcelas(3, 0, 290D, 100D, Mensagem))
        Assert.True(Movimento.Valida_Limite_Parcelas(12, 0, 100D, 0D, Mensagem))
    End Sub

    <Fact>
    Public Sub Importar_Itens_Copia_Os_Validos_E_Devolve_Os_Recusados()
        Dim Bom As New Movimento_Item_Saida With {.Quantidade = 2D, .Preco_Unitario = 10D}
        Bom.Linha_Banco_Dados.Codigo = "A1"
        Dim Ruim As New Movimento_Item_Saida With {.Quantidade = 0D, .Preco_Unitario = 5D}
        Dim Apagado As New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 5D}
        Apagado.Linha_Banco_Dados.Linha_Excluida = True

        Dim Destino As New Classe_Movimento_Saida_Tela_Saida(True)
        Destino.Linha = New Movimento
        Dim Erros = Destino.Importar_Itens({Bom, Ruim, Apagado}, Nothing)

        Assert.Equal({Ruim}, Erros.Keys.ToArray())
        Dim Copia = Assert.Single(Destino.Controlador_Itens.Lista_Sem_Excluidos)
        Assert.NotSame(Bom, Copia)
        Assert.Equal("A1", Copia.Linha_Banco_Dados.Codigo)
        Assert.Equal(20D, Destino.Linha.Preco_Final_Somado)
    End Sub

    <Fact>
    Public Sub Item_Copiado_Comeca_Nao_Efetivado_Salvo_Quando_Mantido()
        Dim Vendido As New Movimento_Item_Saida With {.Quantidade = 2D, .Preco_Unitario = 10D}
        Vendido.Linha_Banco_Dados.Estoque_Efetivado = 2D
        Vendido.Linha_Banco_Dados.Efetivado_Financeiro = True

        Dim Copia As New Classe_Movimento_Saida_Tela_Saida(True)
        Copia.Linha = New Movimento
        Copia.Importar_Itens({Vendido}, Nothing)
        Dim Novo = Assert.Single(Copia.Controlador_Itens.Lista_Sem_Excluidos)
        Assert.Equal(0D, Novo.Linha_Banco_Dados.Estoque_Efetivado)
        Assert.False(Novo.Linha_Banco_Dados.Efetivado_Financeiro)
        Assert.Equal(2D, Vendido.Linha_Banco_Dados.Estoque_Efetivado)

        Dim Recebida As New Classe_Movimento_Saida_Tela_Saida(True)
        Recebida.Linha = New Movimento
        Recebida.Importar_Itens({Vendido}, Nothing, Manter_Estoque_Efetivado:=True)
        Assert.Equal(2D, Assert.Single(Recebida.Controlador_Itens.Lista_Sem_Excluidos).Linha_Banco_Dados.Estoque_Efetivado)
    End Sub

    ''' <summary>
    ''' A service order's item with its lot and serial number imported twice into a sale: each copy has rows of its own
    ''' with the same lot and serial number, new (no key, no item, no movement yet), and the order's item keeps its own rows.
    ''' </summary>
    <Fact>
    Public Sub Item_Copiado_Tem_Lotes_E_Series_Proprios()
        Dim Origem As New Movimento_Item_Saida With {.Quantidade = 2D, .Preco_Unitario = 10D}
        Dim Lote As New View_Movimento_Prod_Serv_Lote With {.Ordem = 5, .Ordem_Movimento = 900, .Ordem_Movimento_Prod_Serv = 50, .Lote = "L-77", .Ordem_Prod_Serv_Lote = 7, .Quantidade_Itens = 2D}
        Dim Serie As New View_Movimento_Prod_Serv_Serie With {.Ordem = 6, .Ordem_Movimento = 900, .Ordem_Movimento_Prod_Serv = 50, .Serie = "S1", .Ordem_Prod_Serv_Serie = 8}
        Origem.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote.Add(Lote)
        Origem.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Add(Serie)

        Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
        Venda.Linha = New Movimento
        Venda.Importar_Itens({Origem}, Nothing)
        Venda.Importar_Itens({Origem}, Nothing)
        Assert.Equal(2, Venda.Controlador_Itens.Lista_Sem_Excluidos.Count)
        For Each Copia In Venda.Controlador_Itens.Lista_Sem_Excluidos
            Dim Lote_Copia = Assert.Single(Copia.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote)
            Dim Serie_Copia = Assert.Single(Copia.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie)
            Assert.Equal({"L-77", "7", "2", "0", "0", "0"}, {Lote_Copia.Lote, CStr(Lote_Copia.Ordem_Prod_Serv_Lote), CStr(Lote_Copia.Quantidade_Itens), CStr(Lote_Copia.Ordem), CStr(Lote_Copia.Ordem_Movimento_Prod_Serv), CStr(Lote_Copia.Ordem_Movimento)})
            Assert.Equal({"S1", "8", "0", "0", "0"}, {Serie_Copia.Serie, CStr(Serie_Copia.Ordem_Prod_Serv_Serie), CStr(Serie_Copia.Ordem), CStr(Serie_Copia.Ordem_Movimento_Prod_Serv), CStr(Serie_Copia.Ordem_Movimento)})
        Next
        Assert.Same(Lote, Assert.Single(Origem.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote))
        Assert.Same(Serie, Assert.Single(Origem.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie))
        Assert.Equal({5, 900, 50}, {Lote.Ordem, Lote.Ordem_Movimento, Lote.Ordem_Movimento_Prod_Serv})
    End Sub

    ''' <summary>
    ''' Sale A of SER1 with S-1, effected, copied into a new sale: S-1 is sold (no longer available), so its item is refused
    ''' with why; the same item of a quote (its stock not moved) keeps S-1, and so does the sale's item copied into an entry.
    ''' </summary>
    <Fact>
    Public Sub Copia_De_Saida_Recusa_O_Item_Cuja_Serie_Nao_Esta_Em_Estoque()
        Dim Item = Function(Efetivado As Decimal)
                       Dim Origem As New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 10D}
                       Origem.Linha_Banco_Dados.Ordem_Prod_Serv = 5
                       Origem.Linha_Banco_Dados.Estoque_Efetivado = Efetivado
                       Origem.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Add(New View_Movimento_Prod_Serv_Serie With {.Serie = "S-1", .Ordem_Prod_Serv = 5, .Ordem_Prod_Serv_Serie = 8})
                       Return Origem
                   End Function
        Dim Vendido = Item(1D)
        Dim Copia As New Classe_Movimento_Saida_Tela_Saida(True), Devolucao As New Classe_Movimento_Entrada_Tela_Entrada(True)
        Dim Erros As Dictionary(Of Movimento_Item, Exception) = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Copia.Linha = New Movimento
                Erros = Copia.Importar_Itens({Vendido, Item(0D)}, Nothing)
                Devolucao.Linha = New Movimento
                Assert.Empty(Devolucao.Importar_Itens({Vendido}, Nothing))
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Prod_Serv_Serie", {New Prod_Serv_Serie With {.Ordem = 8, .Ordem_Prod_Serv = 5, .Serie = "S-1", .Disponivel = False}}}})

        Assert.Equal("A série S-1 não está disponível para este produto.", Assert.Single(Erros, Function(E) E.Key Is Vendido).Value.Message)
        For Each Novo In {Assert.Single(Copia.Controlador_Itens.Lista_Sem_Excluidos), Assert.Single(Devolucao.Controlador_Itens.Lista_Sem_Excluidos)}
            Assert.Equal("S-1", Assert.Single(Novo.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie).Serie)
        Next
    End Sub

    ''' <summary>
    ''' Order 903 imported into a sale not written yet is taken as imported (the screen refuses it again), and item 20 of sale 7
    ''' given back pays 150,00 of it; a new sale started instead, or sale 1 opened from the search (Lida), has imported and been
    ''' given none, and its F2 writes neither.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Ordem_De_Servico_Importada_Na_Venda_Nao_Gravada_Conta_Como_Importada(Lida As Boolean)
        Dim Importadas As New List(Of Boolean), Trocados As New List(Of Decimal)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                Dim OS As New Classe_Saida_Tela_Ordem_Servico
                OS.Controlador_Movimento_Ordem_Servico.Linha = New Movimento_Ordem_Servico With {.Ordem = 903}
                OS.Controlador_Itens.Lista_Adiciona_Linha(New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 10D})
                Importadas.Add(Venda.OS_Importada_Pendente(903))
                Venda.Importar_Itens_Ordem_Servico(OS)
                Importadas.Add(Venda.OS_Importada_Pendente(903))
                Dim Vendido As New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 150D}
                Vendido.Linha_Banco_Dados.Ordem = 20
                Vendido.Linha_Banco_Dados.Ordem_Movimento = 7
                Venda.Adicionar_Prod_Serv_Troca_Simplificada({Vendido})
                Venda.Confirmar_Troca()
                Trocados.Add(Venda.Controlador_Formas_Recebimento_Pagamento.Valor_Produtos_Trocados)
                If Lida Then Assert.True(Venda.Editar_Ordem(1, True, False, Nothing, True, Usar_Ordem:=True).Result) Else Venda.Nova_Linha()
                Importadas.Add(Venda.OS_Importada_Pendente(903))
                Trocados.Add(Venda.Controlador_Formas_Recebimento_Pagamento.Valor_Produtos_Trocados)
                Venda.Gravar()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Entrada_Saida = "S"}}}})

        Assert.Equal({False, True, False}, Importadas)
        Assert.Equal({150D, 0D}, Trocados)
        Assert.DoesNotContain(Servidor.Comandos, Function(C) C.StartsWith("INSERT [dbo].[Movimento_Ordem_Servico_Importada]("))
        Assert.DoesNotContain(Servidor.Comandos.Select(Function(C, I) If(C.StartsWith("INSERT [dbo].[Movimento]("), Servidor.Valores(I), Nothing)), Function(V) V IsNot Nothing AndAlso CStr(V("Entrada_Saida")) = "E")
    End Sub

    ''' <summary>
    ''' Order 904 imported into a sale left for a new one, then order 902, whose only item has quantity 0, and order 903: 902's
    ''' item is refused and, the new sale written with its items, only 903 is kept as imported, so 902, once corrected, and 904
    ''' can still be imported.
    ''' </summary>
    <Fact>
    Public Sub Ordem_De_Servico_Sem_Item_Importado_Nao_Conta_Como_Importada()
        Dim Erros As New List(Of Integer)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                For Each Pedida In {Tuple.Create(904, 1D), Tuple.Create(902, 0D), Tuple.Create(903, 1D)}
                    Dim OS As New Classe_Saida_Tela_Ordem_Servico
                    OS.Controlador_Movimento_Ordem_Servico.Linha = New Movimento_Ordem_Servico With {.Ordem = Pedida.Item1}
                    OS.Controlador_Itens.Lista_Adiciona_Linha(New Movimento_Item_Saida With {.Quantidade = Pedida.Item2, .Preco_Unitario = 10D})
                    Erros.Add(Venda.Importar_Itens_Ordem_Servico(OS).Count)
                    If Pedida.Item1 = 904 Then Venda.Nova_Linha()
                Next
                Venda.Gravar()
            End Sub)

        Assert.Equal({0, 1, 0}, Erros)
        Assert.Equal(903, CInt(Assert.Single(Servidor.Comandos.Select(Function(C, I) If(C.StartsWith("INSERT [dbo].[Movimento_Ordem_Servico_Importada]("), Servidor.Valores(I), Nothing)).Where(Function(V) V IsNot Nothing))("Ordem_Movimento_Ordem_Servico")))
    End Sub

    <Fact>
    Public Sub Estoque_Soma_Os_Itens_Do_Produto_E_Conta_O_Ja_Efetivado()
        Dim Item = Function(Ordem As Integer, Qtde As Decimal, Efetivado As Boolean)
                       Dim Novo As New Movimento_Item_Saida With {.Quantidade = Qtde}
                       Novo.Linha_Banco_Dados.Ordem_Prod_Serv = Ordem
                       Novo.Linha_Banco_Dados.Codigo = "P" & Ordem
                       Novo.Linha_Banco_Dados.Estoque_Efetivado = If(Efetivado, Qtde, 0D)
                       Return CType(Novo, Movimento_Item)
                   End Function
        Dim Estoque = Function(Ordem As Integer) 4D
        Assert.Equal("", Movimento_Item_Estoque(Estoque, Item(1, 3D, False), Item(1, 1D, False)))
        Assert.StartsWith("O produto P1 ", Movimento_Item_Estoque(Estoque, Item(1, 3D, False), Item(1, 2D, False)))
        Assert.Equal("", Movimento_Item_Estoque(Estoque, Item(1, 3D, True), Item(1, 3D, False)))
    End Sub

    <Fact>
    Public Sub Precos_Com_Mais_De_Duas_Decimais_Sao_Arredondados_Para_O_SAT()
        Dim Movimento As New Classe_Movimento_Saida_Tela_Saida(True)
        Movimento.Linha = New Movimento
        Movimento.Controlador_Itens.Lista_Adiciona_Linha(New Movimento_Item_Saida With {.Quantidade = 2D, .Preco_Unitario = 1.235D})
        Movimento.Controlador_Itens.Lista_Adiciona_Linha(New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 3.5D})
        Assert.True(Movimento.Verifica_Se_Existem_Itens_Mais_2Decimais)

        Movimento.Alterar_Preco_Unitario_Para_Duas_Decimais()

        Assert.False(Movimento.Verifica_Se_Existem_Itens_Mais_2Decimais)
        Assert.Equal(1.24D, Movimento.Controlador_Itens.Lista_Sem_Excluidos(0).Preco_Unitario)
        Assert.Equal(5.98D, Movimento.Linha.Preco_Final_Somado)
    End Sub

    <Fact>
    Public Sub Venda_Efetivada_Sai_Do_Estoque_E_Desefetivada_Volta()
        Dim Venda As New Movimento With {.Ordem = 7, .Ordem_Filial = 1, .Entrada_Saida = "S"}
        Dim Item As New Movimento_Item_Saida With {.Quantidade = 3D}
        Item.Linha_Banco_Dados.Ordem_Movimento = 7
        Item.Linha_Banco_Dados.Ordem_Prod_Serv = 5
        Dim Saldo = Function() Classe_ProdServ_Estoque.Saldo({Item.Linha_Banco_Dados}.AsQueryable(), {Venda}.AsQueryable(), 5, 1)

        Classe_Movimento.Marcar_Estoque_Efetivado(Venda, {Item}, True)
        Assert.Equal(-3D, Saldo())
        Assert.True(Venda.Efetivado_Estoque)

        Classe_Movimento.Marcar_Estoque_Efetivado(Venda, {Item}, False)
        Assert.Equal(0D, Saldo())
        Assert.False(Venda.Efetivado_Estoque)
    End Sub

    ''' <summary>The sale screens ask the movement's kind (Linha.Tipo_Operacao) about the operation chosen; its direction stays apart.</summary>
    <Fact>
    Public Sub Operacao_Escolhida_Da_Ao_Movimento_O_Seu_Tipo()
        Dim Consignado = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Venda_Consignado))
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
        Venda.Linha = New Movimento With {.Entrada_Saida = "S"}

        Venda.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 4, .Entrada_Saida = "S", .Tipo = Consignado}

        Assert.True(Venda.Linha.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Venda_Consignado))
        Assert.True(Venda.Operacao_Consignacao)
        Assert.Equal(S9_Ambiente.Enumerador.Tipos_Operacao.Saida, Venda.Tipo_Operacao)
    End Sub

    ''' <summary>
    ''' Entradas, Saídas and the checkout read their movement's operation when they are built (item header, start panel),
    ''' before one is chosen: it is an empty row, which answers as no operation (the note takes the screen's model 55, and the
    ''' grade typing's tax class check of P1, a product with an entry class only, asks for the operation).
    ''' </summary>
    <Fact>
    Public Sub Operacao_Nao_Escolhida_E_Linha_Vazia()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                For Each Movimento As Classe_Movimento In {New Classe_Movimento_Entrada_Tela_Entrada, New Classe_Movimento_Saida_Tela_Saida_Especial(False, S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Movimento_Saida)}
                    Movimento.Nova_Linha()
                    Assert.Equal({0D, 0D}, {Movimento.Controlador_Operacoes.Linha.Ordem, Movimento.Controlador_Operacoes.Linha.Movimenta_Comissao})
                    Assert.Equal("Por favor, escolha a operação.", Assert.Throws(Of InvalidOperationException)(Sub() Movimento.Verificar_Operacao_Escolhida()).Message)
                    Movimento.Configuracoes_Movimento.MODELO_NOTA_PADRAO = "55"
                    Movimento.Atualiza_Modelo_Nota()
                    Assert.Equal("55", Movimento.Linha.Modelo_Nota)
                    Dim Item = Movimento.Controlador_Itens.Instanciar_Linha()
                    Assert.True(Item.Acha_Produto("P1"))
                    Assert.Equal("Informe a operação para verificar a classe de imposto do produto.", Assert.ThrowsAny(Of Exception)(Function() Item.Verifica_Classe_Imposto("SP", Movimento.Controlador_Operacoes.Linha, False)).Message)
                Next
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Prod_Serv", {New Prod_Serv With {.Ordem = 5, .Codigo = "P1", .Ordem_Classe_Imposto_Entrada = 7}}}})
    End Sub

    ''' <summary>The screens name one kind in several ways: a check written with one name holds for an operation registered under another.</summary>
    <Fact>
    Public Sub Tipo_Da_Operacao_Vale_Por_Todos_Os_Seus_Nomes()
        Dim Saida As New Classe_Movimento_Saida_Tela_Saida(True)
        Saida.Linha = New Movimento With {.Entrada_Saida = "S"}
        Saida.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 5, .Entrada_Saida = "S", .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Orçamento_Venda))}
        Assert.True(Saida.Linha.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Tipo_9_Saida_Orcamento))
        Assert.True(Saida.Linha.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Orcamento))
        Assert.False(Saida.Linha.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Pedido_Venda))
        ' A sale keeps its code under every name; a sales order is no consigned goods' purchase.
        Saida.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 6, .Entrada_Saida = "S", .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Saida_Venda))}
        Assert.Equal("VND", Saida.Linha.Tipo_Operacao)
        Saida.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 7, .Entrada_Saida = "S", .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Pedido))}
        Assert.True(Saida.Linha.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.PEDIDO_DE_VENDA))
        Assert.False(Saida.Operacao_Consignacao)
    End Sub

    ''' <summary>
    ''' The save checks hold the movement's kind, as text, against entry and exit kinds together: a numeric kind is found,
    ''' and a DAV or a future delivery sale is neither the return of a sale nor a fixed asset.
    ''' </summary>
    <Fact>
    Public Sub Tipos_Comparados_Sem_Direcao_Como_Texto()
        Dim Saida As New Classe_Movimento_Saida_Tela_Saida(True)
        Saida.Linha = New Movimento With {.Entrada_Saida = "S"}
        Dim Reservados As String() = {JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Entrada.Devolucao_Venda),
                                      JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Entrada.Ativo_Imobilizado),
                                      JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Ativo_Imobilizado)}
        Saida.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 8, .Entrada_Saida = "S", .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Ativo_Imobilizado))}
        Assert.Contains(Saida.Linha.Tipo_Operacao, Reservados)
        For Each Tipo In {S9_Ambiente.Enumerador.Operacao_Saida.Dav, S9_Ambiente.Enumerador.Operacao_Saida.Entrega_Futura}
            Saida.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 9, .Entrada_Saida = "S", .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipo))}
            Assert.DoesNotContain(Saida.Linha.Tipo_Operacao, Reservados)
        Next
    End Sub

    <Fact>
    Public Sub Nota_Ao_Consumidor_Sem_Data_De_Emissao_E_Recusada()
        Dim Saida As New Classe_Movimento_Saida_Tela_Saida(True)
        Dim Nota As New Movimento_Documentos_Fiscais With {.Modelo = "02", .Serie = "1", .Numero = "10"}
        Saida.Controlador_Documentos_Fiscais.Nota_Consumidor = Nota
        Assert.Equal("Data Emissão Consumidor", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Saida.Validar_Dados_Nota_Consumidor()).Nome_Campo)
        Nota.Data_Emissao = Date.Today
        Saida.Validar_Dados_Nota_Consumidor()
    End Sub

    Private Shared Function Movimento_Item_Estoque(Estoque As Func(Of Integer, Decimal), ParamArray Itens() As Movimento_Item) As String
        Return Classe_Movimento_Item.Mensagem_Sem_Estoque(Itens, Estoque)
    End Function

    <Fact>
    Public Sub Movimento_Novo_Recebe_O_Numero_Seguinte_Ao_Maior_Da_Filial()
        Dim Movimentos = {New Movimento With {.Ordem_Filial = 1, .Sequencia = 7}, New Movimento With {.Ordem_Filial = 1, .Sequencia = 3},
                          New Movimento With {.Ordem_Filial = 2, .Sequencia = 40}}.AsQueryable()
        Assert.Equal(8, Classe_Movimento.Proxima_Sequencia(Movimentos, 1))
        Assert.Equal(1, Classe_Movimento.Proxima_Sequencia(Movimentos, 3))
        ' On the database the server gives the highest number: the branch's rows are not read one by one.
        Dim Sql = Consultas_Traduzidas_Testes.Comandos(Sub()
                                                           Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
                                                               Assert.Equal(1, Classe_Movimento.Proxima_Sequencia(Contexto.Set(Of Movimento)(), 1))
                                                           End Using
                                                       End Sub)
        Assert.Contains("MAX(", Assert.Single(Sql))
    End Sub

    <Fact>
    Public Sub Venda_Nova_Recebe_Itens_E_A_Efetivada_No_Financeiro_Os_Recusa()
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
        Venda.Linha = New Movimento
        Venda.Controlador_Itens.Linha = New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 10D}
        Venda.Adiciona_Prod_Serv(False)
        Assert.Single(Venda.Controlador_Itens.Lista_Sem_Excluidos)

        Venda.Linha.Efetivado_Financeiro = True
        Venda.Controlador_Itens.Linha = New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 5D}
        Assert.Throws(Of S9_Excecao.Excecoes.Movimento.Movimentacao_Ja_Efetivada)(Sub() Venda.Adiciona_Prod_Serv(False))
    End Sub

    ''' <summary>
    ''' F2 on a new sale whose operation effects on saving: the save marks the stock with its items and the finance
    ''' effected, and its check (Validar_Movimento) refuses only a movement effected before the save started; a save that
    ''' fails takes the flags back, and items can be added again.
    ''' </summary>
    <Fact>
    Public Sub Gravar_Venda_Nova_Aceita_A_Efetivacao_Que_A_Propria_Gravacao_Marca()
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
        Venda.Linha = New Movimento
        Assert.False(Venda.Linha.Efetivado_Estoque.Value)
        Venda.Controlador_Itens.Linha = New Movimento_Item_Saida With {.Quantidade = 2D, .Preco_Unitario = 10D}
        Venda.Adiciona_Prod_Serv(False)
        Dim Itens = Venda.Controlador_Itens.Lista_Produtos_Sem_Excluidos

        Dim Inicio As New Efetivado_Inicio_Gravacao(Venda.Linha)
        Classe_Movimento.Marcar_Estoque_Efetivado(Venda.Linha, Itens, True)
        Venda.Linha.Efetivado_Financeiro = True
        Inicio.Verificar("saída")

        Inicio.Restaurar(Venda.Linha, Itens)
        Assert.False(Venda.Linha.Efetivado_Estoque.Value)
        Assert.False(Venda.Linha.Efetivado_Financeiro)
        Assert.Equal(0D, Itens.Single().Linha_Banco_Dados.Estoque_Efetivado)
        Venda.Controlador_Itens.Linha = New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 5D}
        Venda.Adiciona_Prod_Serv(False)
        Assert.Equal(2, Venda.Controlador_Itens.Lista_Sem_Excluidos.Count)

        Dim Efetivada As New Movimento With {.Efetivado_Estoque = True}
        Assert.Equal("Essa saída já está efetivada e não é possível alterá-la.",
                     Assert.Throws(Of InvalidOperationException)(Sub() Call New Efetivado_Inicio_Gravacao(Efetivada).Verificar("saída")).Message)
    End Sub

    ''' <summary>
    ''' F2 on a sale of 50,20 whose operation effects finance on saving: with nothing received, or less than the total, the
    ''' finance is not effected (the sale is left for its receipt), with what was received covering the total it is; an
    ''' operation effected by hand leaves it to the receipt whatever was typed.
    ''' </summary>
    <Fact>
    Public Sub Gravar_Efetiva_O_Financeiro_Somente_Com_O_Total_Recebido()
        Dim Codigo = Function(Momento As S9_Ambiente.Enumerador.Operacao_Momento_Efetiva_Financeiro) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Momento))
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
        Venda.Linha = New Movimento
        Venda.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 1, .Entrada_Saida = "S", .Momento_Efetiva_Financeiro = Codigo(S9_Ambiente.Enumerador.Operacao_Momento_Efetiva_Financeiro.Sim)}
        Dim Recebimento = Venda.Controlador_Formas_Recebimento_Pagamento
        Recebimento.Lista_Informacoes_Contas.Add(New Informacoes_Contas_Recebimento_Pagamento With {.Valor_Conta = 50.2D})

        Assert.False(Venda.Recebido_Efetiva_Financeiro())
        Assert.Equal(0D, Venda.Linha.Total_Recebido)
        Recebimento.Linha.Dinheiro_Valor = 50D
        Assert.False(Venda.Recebido_Efetiva_Financeiro())
        Recebimento.Linha.Dinheiro_Valor = 50.2D
        Assert.True(Venda.Recebido_Efetiva_Financeiro())
        Assert.Equal(50.2D, Venda.Linha.Total_Recebido)
        Venda.Controlador_Operacoes.Linha.Momento_Efetiva_Financeiro = Codigo(S9_Ambiente.Enumerador.Operacao_Momento_Efetiva_Financeiro.Manual)
        Assert.False(Venda.Recebido_Efetiva_Financeiro())
    End Sub

    ''' <summary>
    ''' A sale written from the sale screen is written with its version (Versao_Gravacao, the first), which the correction
    ''' letter reads before sending (a sequence converted from the older program starts with "8.").
    ''' </summary>
    <Fact>
    Public Sub Venda_Gravada_Leva_A_Sua_Versao()
        Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Venda = New Classe_Movimento_Saida_Tela_Saida
                                                                Venda.Nova_Linha()
                                                                Venda.Gravar()
                                                            End Sub)
        Assert.Equal("1", Servidor.Inserida("Movimento")("Versao_Gravacao"))
        Assert.False(Venda.Linha.Versao_Gravacao.StartsWith("8."))
    End Sub

    ''' <summary>
    ''' A sale whose sellers the screen took by default (held by their controllers only, as the settings' or the customer's
    ''' sellers are taken) is written with them, so that, read again, its next items take them; one chosen stays.
    ''' </summary>
    <Fact>
    Public Sub Venda_Gravada_Leva_Os_Vendedores_Padrao()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                                                                Venda.Nova_Linha()
                                                                Venda.Linha.Ordem_Vendedor2 = 3
                                                                Venda.Controlador_Vendedor_1.Linha = New Funcionarios With {.Ordem = 7}
                                                                Venda.Controlador_Vendedor_2.Linha = New Funcionarios With {.Ordem = 8}
                                                                Venda.Gravar()
                                                            End Sub)
        Assert.Equal({7, 3}, {CInt(Servidor.Inserida("Movimento")("Ordem_Vendedor1")), CInt(Servidor.Inserida("Movimento")("Ordem_Vendedor2"))})
    End Sub

    ''' <summary>
    ''' Deleting a written sale removes, with the sale, its two items and its search row (which the movement search lists),
    ''' in one save.
    ''' </summary>
    <Fact>
    Public Sub Apagar_Movimento_Remove_Seus_Itens_E_Sua_Linha_De_Pesquisa()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Linha = New Movimento With {.Ordem = 5, .Sequencia = 5}
                Venda.Linha_Nova = False
                For Each Ordem In {11, 12}
                    Dim Item = Venda.Controlador_Itens.Instanciar_Linha()
                    Item.Linha_Banco_Dados.Ordem = Ordem
                    Item.Linha_Banco_Dados.Ordem_Movimento = 5
                    Venda.Controlador_Itens.Lista.Add(Item)
                Next
                Venda.Contexto_Linha.Set(Of View_Movimento_Pesquisa)().Attach(New View_Movimento_Pesquisa With {.Ordem = 5, .Ordem_Movimento = 5})
                Venda.Apagar_Linha()
                Assert.Empty(Venda.Controlador_Itens.Lista)
            End Sub)
        Dim Tabela = Function(Sql As String) Sql.Substring(0, Sql.IndexOf("]"c, Sql.IndexOf("[dbo].[") + 7) + 1)
        Assert.Equal({"DELETE [dbo].[Movimento]", "DELETE [dbo].[View_Movimento_Pesquisa]", "DELETE [dbo].[View_Movimento_Prod_Serv]", "DELETE [dbo].[View_Movimento_Prod_Serv]"},
                     Servidor.Comandos.Where(Function(C) C.StartsWith("DELETE")).Select(Tabela).OrderBy(Function(T) T))
    End Sub

    ''' <summary>
    ''' The next sale of a screen starts with no settlement: not the 50,20 in cash, the key or the card slip of the sale
    ''' before; and a sale read without one (the cashier's next receipt) holds none, so its receipt writes its own.
    ''' </summary>
    <Fact>
    Public Sub Cada_Venda_Da_Tela_Comeca_Da_Sua_Propria_Baixa()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                Dim Baixa = Venda.Controlador_Formas_Recebimento_Pagamento
                For Each Proxima As Action In {Sub() Venda.Nova_Linha(), Sub() Assert.False(Baixa.Acha1(7))}
                    Baixa.Linha.Ordem = 9
                    Baixa.Linha.Dinheiro_Valor = 50.2D
                    Baixa.Controlador_Cartoes.Lista_Formas_Contas.Add(New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Valor = 10D})
                    Proxima()
                    Assert.Same(Baixa, Venda.Controlador_Formas_Recebimento_Pagamento)
                    Assert.Equal({0D, 0D}, {Baixa.Linha.Ordem, Baixa.Valor_Pago_Recebido_Calculado})
                    Assert.Equal(3, Baixa.Linha.Ordem_Filial)
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' After a consumer note read with its sale (note 101, model 02), a new sale starts with no documents: its consumer
    ''' note is a new one, not 101's row.
    ''' </summary>
    <Fact>
    Public Sub Venda_Nova_Nao_Toma_A_Nota_Ao_Consumidor_Da_Venda_Lida()
        Dim Nota_101 As New Movimento_Documentos_Fiscais With {.Ordem = 4, .Ordem_Movimento = 1, .Modelo = "02", .Numero = "101"}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                Dim Documentos = Venda.Controlador_Documentos_Fiscais
                Documentos.Pesquisar(1)
                Documentos.Inicializa_Nota_Consumidor()
                Assert.Equal(4, Documentos.Nota_Consumidor.Ordem)

                Venda.Nova_Linha()
                Assert.Null(Documentos.Nota_Consumidor)
                Documentos.Inicializa_Nota_Consumidor()
                Assert.Equal(0, Documentos.Nota_Consumidor.Ordem)
                Assert.Null(Documentos.Nota_Consumidor.Numero)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Movimento_Documentos_Fiscais", {Nota_101}}})
    End Sub

    ''' <summary>
    ''' A number typed in the sequence box of the movement screens that finds no movement (99) leaves the sale on screen with
    ''' its items (10,00 and 7,00), so its F2 writes them and their total.
    ''' </summary>
    <Fact>
    Public Sub Numero_Que_Nao_Acha_Venda_Deixa_A_Venda_Da_Tela_Com_Os_Itens()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                For Each Preco In {10D, 7D}
                    Dim Item = Venda.Controlador_Itens.Instanciar_Linha()
                    Item.Quantidade = 1D
                    Item.Preco_Unitario = Preco
                    Venda.Controlador_Itens.Lista_Adiciona_Linha(Item)
                Next
                Assert.False(Venda.Editar_Ordem("99", True, False, "99", True).Result)
                Assert.Equal({10D, 7D}, Venda.Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Preco_Unitario))
            End Sub)
    End Sub

    ''' <summary>
    ''' Sale 101 (P1 of code 101, price table 4) typed in the number box of the sale screen after Novo (seller chosen): the item header
    ''' finds a new item ready with the sale's table, which is refused with quantity 0 and with 1 is added after P1.
    ''' </summary>
    <Fact>
    Public Sub Venda_Lida_Pelo_Numero_Recebe_Novos_Itens()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                Venda.Controlador_Vendedor_1.Linha = New Funcionarios With {.Ordem = 7}
                Assert.True(Venda.Editar_Ordem("101", True, False, "101", True).Result)
                Dim P2 = Venda.Controlador_Itens.Linha
                Assert.Equal({0, 0, 4}, {P2.Linha_Banco_Dados.Ordem, P2.Linha_Banco_Dados.Numero_Linha, P2.Linha_Banco_Dados.Ordem_Tabela_Preco})
                Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Venda.Adiciona_Prod_Serv(True))
                P2.Quantidade = 1D
                Venda.Adiciona_Prod_Serv(True)
                Assert.Equal({1, 2}, Venda.Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados.Numero_Linha))
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Entrada_Saida = "S", .Ordem_Tabela_Preco = 4}}},
                {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 1, .Numero_Linha = 1, .Quantidade = 1D, .Codigo = "101"}}}})
    End Sub

    ''' <summary>
    ''' The totals in other price tables of sale 101 (P1 at 10,00 in table 1) typed in the number box: the button asks the sale
    ''' open for editing, and the panel (UC_Movimento_Ver_Preco_Outra_Tabela) reads the sale again, its installment limits by
    ''' the sale's species and its total in table 2 (P1 at 8,00).
    ''' </summary>
    <Fact>
    Public Sub Venda_Lida_Mostra_O_Total_Em_Outra_Tabela()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                Assert.True(Venda.Editar_Ordem("101", True, False, "101", True).Result)
                Assert.Equal(JaltaRio_Classe_Dados.Situacao_Linha.Editando, Venda.Situacao_Linha)
                Dim Painel As New Classe_Movimento_Saida_Tela_Saida(True)
                Painel.Acha1(Venda.Linha.Ordem, True, False)
                Assert.Equal(0, Painel.Retorna_Limite_Parcelas(Venda.Linha.Especie_ID.Value, New Guid(Painel._Seguranca.Identificador_WorkFlow)))
                Painel.Linha.Ordem_Tabela_Preco = 2
                Painel.Calcula_Campos_Totalizadores(Nothing)
                Assert.Equal({10D, 8D}, {Venda.Linha.Preco_Final_Somado, Painel.Linha.Preco_Final_Somado})
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Entrada_Saida = "S", .Ordem_Tabela_Preco = 1, .Preco_Final_Somado = 10D}}},
                {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 1, .Numero_Linha = 1, .Quantidade = 1D, .Preco_Unitario = 10D, .Ordem_Prod_Serv = 5, .Codigo = "P1"}}},
                {"Prod_Serv_Precos", {New Prod_Serv_Precos With {.Ordem = 3, .Ordem_Prod_Serv = 5, .Ordem_Tabela_Preco = 2, .Preco = 8D}}}})
    End Sub

    ''' <summary>
    ''' Two sales in a row on one screen, the second new or a saved one opened from the search (Reaberta): the second's
    ''' NF-e asks its own exit date, not the first's 21/12 15:45.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Cada_Venda_Da_Tela_Pede_A_Sua_Data_De_Saida(Reaberta As Boolean)
        Dim Pedidos As Integer = 0
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                Dim NFe = Venda.Controlador_Movimento_NFe
                ' The date dialog's OK.
                AddHandler Venda.Chama_Tela_Data_Saida_NFe, Sub()
                                                                 Pedidos += 1
                                                                 NFe.Dados_Hora_Saida_NFe.Data_Saida_Sem_Hora = #12/21/2026#
                                                                 NFe.Dados_Hora_Saida_NFe.Hora_Saida = "15:45"
                                                                 NFe.Dados_Hora_Saida_NFe.Preenchido = True
                                                             End Sub
                NFe.Enviar_NFe_Movimento(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe).Wait()
                If Reaberta Then Assert.True(Venda.Acha1(1L)) Else Venda.Nova_Linha()
                Assert.Null(NFe.Dados_Hora_Saida_NFe.Data_Hora())
                NFe.Enviar_NFe_Movimento(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe).Wait()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = "S"}}}})
        Assert.Equal(2, Pedidos)
    End Sub

    ''' <summary>
    ''' On the consumer note screen, sale 101 opened after 103 was saved shows its own note (101's row), not 103's held
    ''' since, and GRAVAR NOTA writes that row.
    ''' </summary>
    <Fact>
    Public Sub Venda_Aberta_Mostra_E_Grava_A_Sua_Nota_Ao_Consumidor()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = "S"}}},
            {"Movimento_Documentos_Fiscais", {New Movimento_Documentos_Fiscais With {.Ordem = 4, .Ordem_Movimento = 1, .Modelo = "02", .Serie = "1", .Numero = "101"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                Venda.Controlador_Documentos_Fiscais.Nota_Consumidor = New Movimento_Documentos_Fiscais With {.Ordem = 6, .Ordem_Movimento = 3, .Modelo = "02", .Numero = "103"}
                Assert.True(Venda.Acha1(1L))
                Assert.Equal("101", Venda.Controlador_Documentos_Fiscais.Nota_Consumidor.Numero)
                Venda.Controlador_Documentos_Fiscais.Nota_Consumidor.Serie = "2"
                Venda.Gravar_Dados_Nota_Consumidor()
            End Sub, Linhas)

        Dim Gravada = Servidor.Atualizada("Movimento_Documentos_Fiscais")
        Assert.Contains(4, Gravada.Values.OfType(Of Integer)())
        Assert.Contains("2", Gravada.Values.OfType(Of String)())
    End Sub

    ''' <summary>
    ''' The delivery panel's freight (10,00) confirmed on a sale of 20,00 goes at once to its product and to the sale's total; a
    ''' product of 25,00 added then takes its share (4,44 / 5,56), each share in the product's ICMS base.
    ''' </summary>
    <Fact>
    Public Sub Frete_Da_Entrega_Vai_Aos_Produtos_E_Ao_Total()
        Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing
        Dim Itens As New List(Of Movimento_Item)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Venda = New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                For Each Valor In {20D, 25D}
                    Dim Item As New Movimento_Item_Saida
                    Item.Linha_Banco_Dados.Tipo = "P"
                    Item.Quantidade = 1D
                    Item.Preco_Unitario = Valor
                    Venda.Adiciona_Prod_Serv(Item).Wait()
                    Itens.Add(Item)
                    If Valor <> 20D Then Continue For
                    Venda.Controlador_Movimento_Entrega.Valor_Frete_Selecionado = 10D
                    Venda.Controlador_Movimento_Entrega.Gravar_Dados_Movimento()
                    Assert.Equal({10D, 30D}, {Item.Linha_Banco_Dados.Frete_Valor, Venda.Linha.Preco_Final_Somado})
                Next
            End Sub)
        Assert.Equal({4.44D, 5.56D, 24.44D}, {Itens(0).Linha_Banco_Dados.Frete_Valor, Itens(1).Linha_Banco_Dados.Frete_Valor, Itens(0).Linha_Banco_Dados.ICMS_Normal_Base})
        Assert.Equal(55D, Venda.Linha.Preco_Final_Somado)
    End Sub

    ''' <summary>
    ''' A customer chosen on a sale with the settings as they come: the sale screens' handler (Concluiu_Acha1_Cli_For) compares
    ''' who pays the freight (FRETE_PAGO_POR) with the option's code and the customer's freight with "N", before its delivery
    ''' takes the customer's carrier; the settings start at "Sem opção".
    ''' </summary>
    <Fact>
    Public Sub Cliente_Da_Venda_Compara_Quem_Paga_O_Frete_Com_As_Configuracoes_Iniciais()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Configuracoes = New Classe_Movimento_Saida_Tela_Saida().Configuracoes_Movimento
                Dim Cliente As New Cli_For With {.Frete = "N"}
                Assert.True(Configuracoes.FRETE_PAGO_POR = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Configuracao.Saida.Opcoes_Frete_Pago_Por.Sem_Opcao))
                Assert.True(Cliente.Frete = "N")
            End Sub)
    End Sub

    ''' <summary>
    ''' The delivery panel's pick of a customer/supplier takes the carrier registered with it (carrier T1, Frete 4, is customer
    ''' 7's), shown by its code and name, not the customer's own usual carrier (2).
    ''' </summary>
    <Fact>
    Public Sub Cliente_Escolhido_Na_Entrega_Da_A_Transportadora_Cadastrada_Com_Ele()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Entrega = New Classe_Movimento_Saida_Tela_Saida().Controlador_Movimento_Entrega
                Entrega.Detalhe_Transportadora.Valor_Salvar = Entrega.Existe_Transportadora_Atraves_Cli_For(7)
                Assert.Equal({"4", "401 - T1"}, {CStr(Entrega.Linha.Ordem_Transportadora), Entrega.Detalhe_Transportadora.Detalhe})
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Cli_For", {New Cli_For With {.Ordem = 7, .Ordem_Transportadora = 2}}},
                {"Frete_Transportadora", {New Frete_Transportadora With {.Ordem_Frete = 4, .Ordem_Cli_For = 7}}},
                {"View_Frete_Transporte_Transportadora", {New View_Frete_Transporte_Transportadora With {.Ordem = 4, .Codigo = "401", .Nome = "T1", .Ordem_Cli_For = 7}}}})
    End Sub

    ''' <summary>
    ''' Two sales in a row on one controller, each with a delivery the panel writes before the sale's first F2 (10,00, then
    ''' 7,00): the sale's save makes the delivery the sale's, the next sale starts with none, and sale 1 read again shows its own.
    ''' </summary>
    <Fact>
    Public Sub Cada_Venda_Tem_A_Sua_Entrega()
        Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing
        Dim Fretes_Novos As New List(Of Decimal), Da_Venda As New List(Of Boolean)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Venda = New Classe_Movimento_Saida_Tela_Saida(True)
                For Each Frete In {10D, 7D}
                    Venda.Nova_Linha()
                    Dim Entrega = Venda.Controlador_Movimento_Entrega
                    Fretes_Novos.Add(Entrega.Valor_Frete_Selecionado)
                    Entrega.Valor_Frete_Selecionado = Frete
                    Entrega.Gravar_Linha()
                    Dim Item = Venda.Controlador_Itens.Instanciar_Linha()
                    Item.Linha_Banco_Dados.Ordem_Prod_Serv = 5
                    Item.Quantidade = 1D
                    Venda.Controlador_Itens.Lista_Adiciona_Linha(Item)
                    Venda.Gravar()
                    Da_Venda.Add(Entrega.Linha.Ordem_Movimento = Venda.Linha.Ordem)
                Next
            End Sub)
        Assert.Equal({0D, 0D}, Fretes_Novos)
        Assert.Equal({True, True}, Da_Venda)
        Assert.Equal(2, Servidor.Comandos.Where(Function(C) C.StartsWith("INSERT [dbo].[Movimento_Entrega]")).Count())

        Consultas_Traduzidas_Testes.Servidor(
            Sub() Assert.True(Venda.Acha1(1L)),
            New Dictionary(Of String, IEnumerable) From {
                {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = "S"}}},
                {"Movimento_Entrega", {New Movimento_Entrega With {.Ordem = 4, .Ordem_Movimento = 1, .Valor_Frete = 10D}}}})
        Assert.Equal(10D, Venda.Controlador_Movimento_Entrega.Valor_Frete_Selecionado)
    End Sub

    ''' <summary>
    ''' A customer with no carrier made a carrier from the sale's delivery panel ("cadastrar uma nova transportadora"): the
    ''' carriers' register gets a carrier of his name and documents whose customer is he, and he and the delivery take its key.
    ''' </summary>
    <Fact>
    Public Sub Transportadora_Cadastrada_Do_Cliente_Vai_Ao_Cadastro_De_Transportadoras()
        Dim Entrega As Classe_Movimento_Entrega = Nothing
        Dim Erro As String = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                Entrega = Venda.Controlador_Movimento_Entrega
                Erro = Entrega.Buscar_Transportadora_Erro(7).Result
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Cli_For", {New Cli_For With {.Ordem = 7, .Codigo = "70", .Nome = "Cliente C", .Fisica_Juridica = "J", .CNPJ = "11222333000181"}}}})
        Assert.Equal("", Erro)
        Dim Frete = Servidor.Inserida("Frete"), Dados = Servidor.Inserida("Frete_Transportadora")
        Assert.Equal({"Cliente C", "T", "7", "11222333000181"}, {Frete("Nome"), Frete("Tipo_Transporte"), Dados("Ordem_Cli_For"), Dados("CNPJ")}.Select(Function(V) CStr(V)))
        Assert.Equal({CStr(Frete("Ordem")), CStr(Frete("Ordem"))}, {CStr(Servidor.Atualizada("Cli_For")("@0")), CStr(Entrega.Linha.Ordem_Transportadora)})
    End Sub

    ''' <summary>
    ''' A sale with no customer, sellers or commissioned, new or read again, holds them as empty rows, which the screen's
    ''' item header reads when it is built and to start the item after P1 (Confirma_Prod_Serv).
    ''' </summary>
    <Fact>
    Public Sub Venda_Sem_Vendedor_2_Nem_Comissionado_Os_Tem_Em_Linhas_Vazias()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                For Each Lida In {False, True}
                    Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                    If Lida Then Assert.True(Venda.Acha1(1L)) Else Venda.Nova_Linha()
                    Assert.Equal({0, 0, 0, 0}, {Venda.Controlador_Cli_For.Linha.Ordem, Venda.Controlador_Vendedor_1.Linha.Ordem, Venda.Controlador_Vendedor_2.Linha.Ordem, Venda.Controlador_Comissionado.Linha.Ordem})
                    ' Read again (as an import does), it keeps the commissioned chosen.
                    Venda.Controlador_Comissionado.Linha = New Cli_For With {.Ordem = 2}
                    If Lida Then Assert.True(Venda.Acha1(1L)) : Assert.Equal(2, Venda.Controlador_Comissionado.Linha.Ordem)
                Next
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = "S"}}}})
    End Sub

    ''' <summary>
    ''' Sale 1, with second seller 3 and an item of commissioned 5, read on a screen that held seller 7, holds its own (from
    ''' which the item header starts its next item); sale 2, with none, read after it holds none.
    ''' </summary>
    <Fact>
    Public Sub Venda_Lida_Tem_Os_Seus_Vendedores_E_Comissionado()
        Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing
        Dim Pessoas = Function() {Venda.Controlador_Vendedor_1.Linha.Ordem, Venda.Controlador_Vendedor_2.Linha.Ordem, Venda.Controlador_Comissionado.Linha.Ordem}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Venda = New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Controlador_Vendedor_2.Linha = New Funcionarios With {.Ordem = 7}
                Assert.True(Venda.Acha1(1L))
            End Sub, New Dictionary(Of String, IEnumerable) From {
            {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = "S", .Ordem_Vendedor2 = 3}}},
            {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 4, .Ordem_Movimento = 1, .Ordem_Comissionado = 5}}},
            {"Funcionarios", {New Funcionarios With {.Ordem = 3}}}, {"Cli_For", {New Cli_For With {.Ordem = 5}}}})
        Assert.Equal({0, 3, 5}, Pessoas())
        Consultas_Traduzidas_Testes.Servidor(Sub() Assert.True(Venda.Acha1(2L)), New Dictionary(Of String, IEnumerable) From {
            {"Movimento", {New Movimento With {.Ordem = 2, .Sequencia = 102, .Ordem_Filial = 3, .Entrada_Saida = "S"}}}})
        Assert.Equal({0, 0, 0}, Pessoas())
    End Sub

    ''' <summary>
    ''' The delivery panel of a sale of P1 2 × 10,00 and P2 1 × 25,00 (a service beside them counts no unit) with 12 kg typed: the
    ''' weight is the sale's Peso_Final, and the freights with prices for SP are listed with their values for it, in São Paulo (the
    ''' capital) the own fleet per item 14,00, the carrier per parcel 12,00 with its carrier's key, the per-weight one
    ''' 28,00 (10–50 kg); in Campinas 21,00, 18,00, 28,00; one with prices for RJ only is not listed, nor the carrier in MG, whose
    ''' row the carrier register wrote with no prices. The state typed in the panel's UF box announces the list again.
    ''' </summary>
    <Fact>
    Public Sub Entrega_Lista_Os_Fretes_Do_Estado_Com_Os_Valores_Da_Venda_E_O_Peso_Vai_A_Venda()
        Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Venda = New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                For Each Dados In {("P", 2D, 10D), ("P", 1D, 25D), ("V", 4D, 5D)}
                    Dim Item As New Movimento_Item_Saida
                    Item.Linha_Banco_Dados.Tipo = Dados.Item1
                    Item.Quantidade = Dados.Item2
                    Item.Preco_Unitario = Dados.Item3
                    Venda.Adiciona_Prod_Serv(Item).Wait()
                Next
                Venda.Controlador_Movimento_Entrega.Peso = 12D
            End Sub)
        Assert.Equal(12D, Venda.Linha.Peso_Final)
        Dim Avisos As New List(Of String)
        AddHandler Venda.Controlador_Movimento_Entrega.PropertyChanged, Sub(S, E) Avisos.Add(E.PropertyName)
        Campos_Ligados_Testes.Escrever(Venda.Controlador_Movimento_Entrega, Campos_Ligados_Testes.Caminho("UC_Endereco_Entrega", "Estado", "SelectedItem"), "MG")
        Assert.Contains("Linhas_Frete", Avisos)

        Dim Estado = Function(Tipo As String, Uf As String)
                         Return New Frete_Estado With {.Estado = Uf, .Capital = "São Paulo", .Tipo_Calculo = Tipo, .Capital_Item_Primeiro = 10D, .Capital_Item_Adicional = 2D,
                                                       .Interior_Item_Primeiro = 15D, .Interior_Item_Adicional = 3D, .Capital_Encomenda = 12D, .Interior_Encomenda = 18D}
                     End Function
        Dim Por_Peso = Estado("P", "SP")
        Por_Peso.Frete_Peso.Add(New Frete_Peso With {.Peso_Inicial = 0D, .Peso_Final = 10D, .Valor_Primeiro = 8D, .Valor_Adicional = 1D})
        Por_Peso.Frete_Peso.Add(New Frete_Peso With {.Peso_Inicial = 10D, .Peso_Final = 50D, .Valor_Primeiro = 20D, .Valor_Adicional = 4D})
        Dim Fretes = {New Frete With {.Ordem = 1, .Codigo = "FP", .Nome = "Frota própria", .Tipo_Transporte = "P", .Frete_Estado = {Estado("I", "SP")}},
                      New Frete With {.Ordem = 2, .Codigo = "FT", .Nome = "Transportadora T1", .Tipo_Transporte = "T", .Frete_Estado = {Estado("E", "SP"), New Frete_Estado With {.Estado = "MG", .Tipo_Calculo = "I"}}},
                      New Frete With {.Ordem = 3, .Codigo = "FW", .Nome = "Frota por peso", .Tipo_Transporte = "P", .Frete_Estado = {Por_Peso}},
                      New Frete With {.Ordem = 4, .Codigo = "FR", .Nome = "Frota do Rio", .Tipo_Transporte = "P", .Frete_Estado = {Estado("E", "RJ")}}}
        Dim Entrega = Venda.Controlador_Movimento_Entrega
        For Each Cidade In {"São Paulo", "Campinas"}
            Dim Linhas = Classe_Movimento_Entrega.Montar_Linhas_Frete(Fretes, {New Frete_Transportadora With {.Ordem_Frete = 2, .Ordem_Cli_For = 40}}, "SP", Cidade,
                                                                     Entrega.Quantidade_Itens, Entrega.Peso)
            Assert.Equal({"FW", "FP", "FT"}, Linhas.Select(Function(L) L.Codigo_Frete))
            Assert.Equal(If(Cidade = "Campinas", {28D, 21D, 18D}, {28D, 14D, 12D}), Linhas.Select(Function(L) L.Valor_Frete))
            Assert.Equal({0, 0, 2}, Linhas.Select(Function(L) L.Ordem_Frete))
        Next
        Assert.Empty(Classe_Movimento_Entrega.Montar_Linhas_Frete(Fretes, {}, "MG", "Belo Horizonte", Entrega.Quantidade_Itens, Entrega.Peso))
    End Sub

    ''' <summary>
    ''' A sale of P1 whose sellers and commissioned are changed before P2 is entered (TROCAR Vendedor 1 to 3, Vendedor 2 to 2,
    ''' the commissioned to 5): P1 and P2 are written with sellers 3 and 2, as the screen warns, and P2, the item then being
    ''' entered, with the commissioned 5.
    ''' </summary>
    <Fact>
    Public Sub Vendedores_Trocados_Vao_A_Todos_Os_Itens_E_O_Comissionado_Ao_Seguinte()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Cli_For", {New Cli_For With {.Ordem = 5}}}}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                Venda.Nova_Linha()
                Venda.Controlador_Itens.Linha = New Movimento_Item_Saida With {.Quantidade = 1D}
                Venda.Adiciona_Prod_Serv(True)
                Venda.Controlador_Itens.Nova_Linha()
                Linhas("Funcionarios") = {New Funcionarios With {.Ordem = 3}}
                Venda.Troca_Vendedor1(3)
                Linhas("Funcionarios") = {New Funcionarios With {.Ordem = 2}}
                Venda.Troca_Vendedor2(2)
                Venda.Troca_Comissionado(5)
                Venda.Controlador_Itens.Linha.Quantidade = 1D
                Venda.Adiciona_Prod_Serv(True)
                Assert.Equal({3, 2, 0, 3, 2, 5}, Venda.Controlador_Itens.Lista.SelectMany(Function(I) {I.Linha_Banco_Dados.Ordem_Vendedor, I.Linha_Banco_Dados.Ordem_Vendedor2, I.Linha_Banco_Dados.Ordem_Comissionado}))
            End Sub, Linhas)
    End Sub

    ''' <summary>A serial number typed on the product line is the item's when the product has it available; an unknown one is refused to its box.</summary>
    <Fact>
    Public Sub Serie_Digitada_Na_Linha_Vai_Para_O_Item()
        Dim Venda_Com_Serie = Function(Serie As String)
                                  Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                                  Venda.Linha = New Movimento
                                  Venda.Configuracoes_Movimento.PRODUTO_SERIE_UM_POR_LINHA = True
                                  Venda.Controlador_Itens.Linha = New Movimento_Item_Saida With {.Quantidade = 1D}
                                  Venda.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Prod_Serv = 9
                                  Venda.Controlador_Itens.Linha.Controlador_Movimento_Item_Serie.Linha.Serie = Serie
                                  Return Venda
                              End Function
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda = Venda_Com_Serie("S-001")
                Venda.Adiciona_Prod_Serv(False)
                Assert.Equal(11, Assert.Single(Assert.Single(Venda.Controlador_Itens.Lista_Sem_Excluidos).Controlador_Movimento_Item_Serie.Lista).Ordem_Prod_Serv_Serie)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Prod_Serv_Serie", {New Prod_Serv_Serie With {.Ordem = 11, .Ordem_Prod_Serv = 9, .Serie = "S-001", .Disponivel = True}}},
                                                                  {"View_Prod_Serv_Series", {New View_Prod_Serv_Series With {.Ordem = 11, .Ordem_Prod_Serv = 9, .Ordem_Filial = 3, .Serie = "S-001"}}}})
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda = Venda_Com_Serie("S-009")
                Dim Avisos = 0
                AddHandler Venda.Serie_Linha_Ocorreu_Erro, Sub(ex) Avisos += 1
                Assert.Equal("Série", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Venda.Adiciona_Prod_Serv(False)).Nome_Campo)
                Assert.Equal(1, Avisos)
                Assert.Empty(Venda.Controlador_Itens.Lista_Sem_Excluidos)
            End Sub)
    End Sub

    ''' <summary>
    ''' The sale screen on its blank movement, a change typed, reads the sale chosen in its search by its key (Seleciona_Linha,
    ''' what the screen's Selecionar awaits): sale 1 (C1, P1 2 x 10,00, 20,00 in cash), then sale 2 (C2, P2 1 x 5,00, nothing
    ''' paid), then sale 1 again, each with only its own customer, items and payment, unchanged, with a next item ready.
    ''' </summary>
    <Fact>
    Public Sub Venda_Escolhida_Na_Busca_E_Lida_Com_Os_Seus_Itens_Cliente_E_Pagamento()
        Dim Vendas = Function(Ordem As Integer) New Dictionary(Of String, IEnumerable) From {
            {"Movimento", {New Movimento With {.Ordem = Ordem, .Sequencia = 100 + Ordem, .Ordem_Filial = 3, .Entrada_Saida = "S", .Ordem_Cli_For = 6 + Ordem}}},
            {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 10 + Ordem, .Ordem_Movimento = Ordem, .Numero_Linha = 1, .Codigo = "P" & Ordem, .Quantidade = 3D - Ordem, .Preco_Unitario = 15D - 5D * Ordem}}},
            {"Cli_For", {New Cli_For With {.Ordem = 6 + Ordem, .Codigo = "C" & Ordem}}},
            {"Financeiro_Formas_Recebimento_Pagamento_v2", If(Ordem = 1, {New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 4, .Ordem_Movimento = 1, .Dinheiro_Valor = 20D}}, {})}}
        Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing, Recebimento As Classe_Formas_Recebimento_Pagamento_v2 = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Venda = New Classe_Movimento_Saida_Tela_Saida(False)
                                                 Recebimento = Venda.Controlador_Formas_Recebimento_Pagamento
                                                 Venda.Nova_Linha()
                                             End Sub)
        For Each Ordem In {1, 2, 1}
            Venda.Linha.Observacao = "digitada"
            Consultas_Traduzidas_Testes.Servidor(Sub() Assert.True(Venda.Seleciona_Linha(Ordem).Result.Resultado), Vendas(Ordem))
            Assert.Equal({CObj(Ordem), False, False, "C" & Ordem, If(Ordem = 1, 20D, 0D)},
                         {Venda.Linha.Ordem, Venda.Linha_Nova, Venda.Movimento_Alterado, Venda.Controlador_Cli_For.Linha.Codigo, Recebimento.Linha.Dinheiro_Valor})
            Dim Item = Assert.Single(Venda.Controlador_Itens.Lista_Sem_Excluidos)
            Assert.Equal({"P" & Ordem, CStr(3D - Ordem), CStr(15D - 5D * Ordem)}, {Item.Linha_Banco_Dados.Codigo, CStr(Item.Quantidade), CStr(Item.Preco_Unitario)})
            Assert.Equal(0, Venda.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem)
        Next
    End Sub

End Class

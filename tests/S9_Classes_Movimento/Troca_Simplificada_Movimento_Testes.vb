Imports S9_Classes
Imports Xunit

Public Class Troca_Simplificada_Movimento_Testes

    Private Shared Function Item(Quantidade As Decimal, Preco As Decimal, Desconto_Percentual As Decimal) As Movimento_Item
        Dim Novo As New Movimento_Item_Entrada
        Novo.Quantidade = Quantidade
        Novo.Preco_Unitario = Preco
        Novo.Desconto_Percentual = Desconto_Percentual
        Return Novo
    End Function

    <Fact>
    Public Sub Valor_Trocado_Soma_Os_Itens_Devolvidos_Com_Desconto()
        Dim Totais = Classe_Movimento_Saida_Tela_Saida.Totalizar_Trocados({Item(2D, 10D, 10D), Item(1D, 5D, 0D)})
        Assert.Equal(23D, Totais.Valor)
        Assert.Equal(3D, Totais.Quantidade)
    End Sub

    ''' <summary>
    ''' The sale written takes with it the returns confirmed in its exchange and those written before, not one left
    ''' pending; once its stock is effected, so is that of a return whose operation moves stock.
    ''' </summary>
    <Fact>
    Public Sub Venda_Grava_As_Devolucoes_Confirmadas_Com_O_Estoque_Efetivado_Como_O_Seu()
        Dim Entrada = Function(Ordem As Integer, Confirmado As Boolean, Movimenta_Estoque As Decimal)
                          Dim Nova As New Classe_Entrada_Tela_Troca_Simplificada With {.Confirmado = Confirmado}
                          Nova.Linha = New S9_Classe_Dados.Movimento With {.Ordem = Ordem, .Entrada_Saida = "E"}
                          Nova.Controlador_Operacoes.Linha = New S9_Classe_Dados.Operacoes With {.Ordem = 1, .Movimenta_Estoque = Movimenta_Estoque}
                          Nova.Controlador_Itens.Lista_Adiciona_Linha(Item(2D, 10D, 0D))
                          Return Nova
                      End Function
        Dim Confirmada = Entrada(0, True, 1D), Gravada = Entrada(12, False, 0D), Pendente = Entrada(0, False, 1D)
        Dim Venda As New S9_Classe_Dados.Movimento With {.Ordem = 30, .Entrada_Saida = "S"}

        Assert.Equal({Confirmada, Gravada}, Classe_Movimento_Saida_Tela_Saida.Entradas_Gravar_Com_Venda(Venda, {Confirmada, Gravada, Pendente}))
        Assert.False(Confirmada.Linha.Efetivado_Estoque.GetValueOrDefault())
        Assert.Equal({30, 30, 0}, {Confirmada, Gravada, Pendente}.Select(Function(E) E.Linha.Ordem_Movimento_Troca))

        Venda.Efetivado_Estoque = True
        Classe_Movimento_Saida_Tela_Saida.Entradas_Gravar_Com_Venda(Venda, {Confirmada, Gravada, Pendente})
        Assert.True(Confirmada.Linha.Efetivado_Estoque)
        Assert.Equal(2D, Confirmada.Controlador_Itens.Lista_Sem_Excluidos(0).Linha_Banco_Dados.Estoque_Efetivado)
        Assert.False(Gravada.Linha.Efetivado_Estoque.GetValueOrDefault())
        Assert.False(Pendente.Linha.Efetivado_Estoque.GetValueOrDefault())
    End Sub

    ''' <summary>Undoing a sale undoes the returns of its exchange whose goods count in the stock, and only those.</summary>
    <Fact>
    Public Sub Desefetivar_Venda_Desfaz_As_Devolucoes_Da_Sua_Troca()
        Dim Movimentos = {New S9_Classe_Dados.Movimento With {.Ordem = 40, .Ordem_Movimento_Troca = 30, .Efetivado_Estoque = True},
                          New S9_Classe_Dados.Movimento With {.Ordem = 41, .Ordem_Movimento_Troca = 30, .Efetivado_Estoque = False},
                          New S9_Classe_Dados.Movimento With {.Ordem = 42, .Ordem_Movimento_Troca = 31, .Efetivado_Estoque = True},
                          New S9_Classe_Dados.Movimento With {.Ordem = 43, .Efetivado_Estoque = True}}.AsQueryable()

        Assert.Equal({40}, Classe_Movimento_Saida_Tela_Saida.Entradas_Da_Troca(30, Movimentos))
        Assert.Empty(Classe_Movimento_Saida_Tela_Saida.Entradas_Da_Troca(0, Movimentos))
    End Sub

    ''' <summary>An item given back comes into the return of its sale not counting in the stock, as the sale's item did.</summary>
    <Fact>
    Public Sub Item_Devolvido_Entra_Na_Devolucao_Sem_O_Estoque_Efetivado_Da_Venda()
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida
        Venda.Linha = New S9_Classe_Dados.Movimento With {.Entrada_Saida = "S"}
        Dim Devolucao As New Classe_Entrada_Tela_Troca_Simplificada
        Devolucao.Linha = New S9_Classe_Dados.Movimento With {.Entrada_Saida = "E", .Ordem_Movimento_Referenciado = 7}
        Venda.Controladores_Entrada.Add(Devolucao)
        Dim Vendido As New Movimento_Item_Saida With {.Quantidade = 2D, .Preco_Unitario = 10D}
        Vendido.Linha_Banco_Dados.Ordem = 70
        Vendido.Linha_Banco_Dados.Ordem_Movimento = 7
        Vendido.Linha_Banco_Dados.Estoque_Efetivado = 2D

        Assert.Equal("", Venda.Adicionar_Prod_Serv_Troca_Simplificada({Vendido}))
        ' Given back twice it is refused; removed from the exchange, it may be given back again.
        Assert.EndsWith("já foi devolvido nesta troca.", Venda.Adicionar_Prod_Serv_Troca_Simplificada({Vendido}))
        Devolucao.Controlador_Itens.Marca_Linha_Excluida(Assert.Single(Devolucao.Controlador_Itens.Lista_Sem_Excluidos))
        Assert.Equal("", Venda.Adicionar_Prod_Serv_Troca_Simplificada({Vendido}))

        Assert.Equal(0D, Assert.Single(Devolucao.Controlador_Itens.Lista_Sem_Excluidos).Linha_Banco_Dados.Estoque_Efetivado)
        Assert.Equal(20D, Venda.Valor_Total_Produtos_Trocados)
        ' Only a return confirmed with the sale pays for it.
        Assert.Equal(0D, Venda.Controlador_Formas_Recebimento_Pagamento.Valor_Produtos_Trocados)
        Devolucao.Confirmado = True
        Venda.Calcular_Valor_Produtos_Trocados()
        Assert.Equal(20D, Venda.Controlador_Formas_Recebimento_Pagamento.Valor_Produtos_Trocados)
    End Sub

    ''' <summary>
    ''' The Saídas screen's Devolução tab: 1 x 10,00 and 2 x 4,00 given back count nothing in the sale until confirmed with it, as
    ''' the screen confirms them before its receipt and its save; then they pay 18,00 of it and their return is written with the
    ''' sale, keeping it (Ordem_Movimento_Troca).
    ''' </summary>
    <Fact>
    Public Sub Troca_Confirmada_Com_A_Venda_Conta_Nela_E_E_Gravada_Com_Ela()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                Dim Devolucao As New Classe_Entrada_Tela_Troca_Simplificada(S9_Classe_Dados.S9DbContext.Conexao)
                Devolucao.Controlador_Itens.Lista_Adiciona_Linha(Item(1D, 10D, 0D))
                Devolucao.Controlador_Itens.Lista_Adiciona_Linha(Item(2D, 4D, 0D))
                Venda.Controladores_Entrada.Add(Devolucao)
                Venda.Calcular_Valor_Produtos_Trocados()
                Assert.Equal(0D, Venda.Controlador_Formas_Recebimento_Pagamento.Valor_Produtos_Trocados)

                Venda.Confirmar_Troca()
                Assert.Equal(18D, Venda.Controlador_Formas_Recebimento_Pagamento.Valor_Produtos_Trocados)
                Venda.Gravar()
            End Sub)
        Dim Movimentos = Servidor.Comandos.Select(Function(C, I) If(C.StartsWith("INSERT [dbo].[Movimento]("), Servidor.Valores(I), Nothing)).Where(Function(V) V IsNot Nothing).ToList()
        Assert.Equal({"S", "E"}, Movimentos.Select(Function(M) CStr(M("Entrada_Saida"))))
        Assert.Equal(CStr(Movimentos(0)("Ordem")), CStr(Movimentos(1)("Ordem_Movimento_Troca")))
    End Sub

    ''' <summary>
    ''' A return of the exchange written twice, as the sale writes it: the document its items were filed under (note 555) is
    ''' written with it once, under its key.
    ''' </summary>
    <Fact>
    Public Sub Devolucao_Gravada_Leva_O_Documento_Dos_Seus_Itens()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Devolucao As New Classe_Entrada_Tela_Troca_Simplificada(S9_Classe_Dados.S9DbContext.Conexao)
                Devolucao.Controlador_Documentos_Fiscais_Referenciados.Nova_Linha()
                Devolucao.Controlador_Documentos_Fiscais_Referenciados.Linha.Tipo_Nota = "NF"
                Devolucao.Controlador_Documentos_Fiscais_Referenciados.Linha.Numero_Documento = 555
                Devolucao.Controlador_Itens.Lista_Adiciona_Linha(Item(1D, 10D, 0D))
                Devolucao.Gravar()
                Devolucao.Gravar()
            End Sub)
        Dim Documento = Servidor.Inserida("View_Movimento_Documentos_Fiscais_Referenciados_V103")
        Assert.Equal({CStr(Servidor.Inserida("Movimento")("Ordem")), "555"}, {CStr(Documento("Ordem_Movimento")), CStr(Documento("Numero_Documento"))})
        Assert.Single(Servidor.Comandos, Function(C) C.StartsWith("INSERT [dbo].[View_Movimento_Documentos_Fiscais_Referenciados_V103]"))
    End Sub

End Class

Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports Xunit

Public Class Consignacao_Acerto_Testes

    <Fact>
    Public Sub Acerto_Nao_Passa_O_Saldo_Consignado()
        Dim Item As New Consignacao_AcertoDetalhe With {.Prod_Serv_Codigo = "10", .Quantidade_Saldo = 5, .Preco_Unitario = 2.5D}
        Item.Quantidade_Devolvida = 2
        Item.Quantidade_Efetivada = 3
        Item.Validar_Saldo()
        Assert.Equal(0D, Item.Quantidade_Restante)
        Assert.Equal(7.5D, Item.Valor_Efetivado)
        Item.Quantidade_Consignada = 1
        Assert.Throws(Of S9_Excecao.Consignacao.Saldo_ErradoException)(Sub() Item.Validar_Saldo())
    End Sub

    <Fact>
    Public Sub Acerto_Grava_Devolucao_Venda_E_Nova_Consignacao_E_O_Saldo_Nao_Conta_Duas_Vezes()
        Dim Item As New Consignacao_AcertoDetalhe With {.Prod_Serv_Codigo = "10", .Quantidade_Saldo = 10}
        Item.Quantidade_Devolvida = 3
        Item.Quantidade_Efetivada = 2
        Item.Quantidade_Consignada = 4
        Dim Saida = Enumerador.Tipos_Operacao.Saida
        Dim Documentos = Classe_Consignacao.Documentos_Acerto(Saida, {Item, New Consignacao_AcertoDetalhe With {.Quantidade_Saldo = 1}})

        ' What is consigned again comes back from the old consignments and goes out in the new one.
        Assert.Equal({"Devolucao E 7", "Efetivacao S 2", "Consignacao S 4"},
                     Documentos.Select(Function(D) D.Documento.ToString() & " " & If(D.Entrada, "E", "S") & " " & D.Quantidades.Single().Value))

        ' The balance the search reads back: the old consignment of 10 and the settlement's movements, by their direction and kind.
        Dim Codigo = Function(Entrada As Boolean) CStr(Ex_Enumeradores.Ler_Codigo(If(Entrada, Enumerador.Tipos_Operacao.Entrada, Saida)))
        Dim Movimentos = {(Codigo(False), CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Consignado)), 10D)}.
            Concat(Documentos.Select(Function(D) (Codigo(D.Entrada), D.Tipo_Operacao, D.Quantidades.Single().Value)))
        Assert.Equal(5D, Classe_Consignacao.Saldo_Consignado(Movimentos.Select(Function(M) (Classe_Consignacoes_Relatorios.Tipo_Movimento(Saida, M.Item1, M.Item2), M.Item3))))
    End Sub

    ''' <summary>The reader mode chosen in "Estou informando" ("Devolução / Venda") sends each read to the returned column.</summary>
    <Fact>
    Public Sub Modo_Escolhido_Na_Lista_Do_Leitor_Devolve_O_Lido()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Acerto As New Classe_Consignacao(Enumerador.Tipos_Operacao.Saida)
                Dim Item As New Consignacao_AcertoDetalhe With {.Ordem_Prod_Serv = 1, .Prod_Serv_Codigo = "P1", .Quantidade_Saldo = 3}
                Acerto.Lista.Add(Item)
                Acerto.Tipo_Lancamento_Leitor = CInt(Acerto.Tipos_Lancamento_Leitor.Single(Function(T) T.Nome = "Devolução / Venda").Codigo)
                Acerto.Prod_Serv_Lancamento = New S9_Utilitarios_Dados.Funcoes_Util_Dados.Retorno_Encontra_Produto With {.Ordem = 1}
                Acerto.Localiza_Prod_Serv_Lancamento("", "")
                Acerto.Alterar_Quantidades_Saldos_Leitor()
                Assert.Equal({1D, 0D}, {Item.Quantidade_Devolvida, Item.Quantidade_Efetivada})
            End Sub)
    End Sub

End Class

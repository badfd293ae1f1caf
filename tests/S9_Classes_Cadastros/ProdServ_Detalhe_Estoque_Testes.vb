Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class ProdServ_Detalhe_Estoque_Testes

    <Fact>
    Public Sub Estoque_por_filial_e_cor_soma_entradas_tira_saidas_e_lista_toda_filial()
        Dim Movimentacoes As New List(Of Classe_ProdServ_Detalhe_Estoque.Movimentacao) From {
            New Classe_ProdServ_Detalhe_Estoque.Movimentacao With {.Ordem_Filial = 1, .Entrada_Saida = "E", .Ordem_Cor = 4, .Quantidade = 10},
            New Classe_ProdServ_Detalhe_Estoque.Movimentacao With {.Ordem_Filial = 1, .Entrada_Saida = "S", .Ordem_Cor = 4, .Quantidade = 3.456D},
            New Classe_ProdServ_Detalhe_Estoque.Movimentacao With {.Ordem_Filial = 1, .Entrada_Saida = "E", .Ordem_Cor = 5, .Quantidade = 2}}

        Dim Linhas = Classe_ProdServ_Detalhe_Estoque.Saldos(Movimentacoes, {1, 2}, 9, 2)

        Assert.Equal(3, Linhas.Count)
        Assert.Equal(6.54D, Linhas.Single(Function(L) L.Ordem_Cor = 4).Estoque_Atual)
        Assert.Equal(2D, Linhas.Single(Function(L) L.Ordem_Cor = 5).Estoque_Atual)
        Assert.Equal(0D, Linhas.Single(Function(L) L.Ordem_Filial = 2).Estoque_Atual)
        Assert.True(Linhas.All(Function(L) L.Ordem_Prod_Serv = 9))
    End Sub

    ''' <summary>
    ''' The minimum/ideal stock tab reopened lists the 3/4 typed for a branch without a row, in the one row it had, and
    ''' one row is written for the branch.
    ''' </summary>
    <Fact>
    Public Sub Estoque_Minimo_E_Ideal_Digitado_Volta_Ao_Reabrir_A_Aba_Numa_Linha_Por_Filial()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Controlador As New Classe_ProdServ_Estoque_Min_Ideal(9)
                Controlador.Pesquisar()
                Dim Linha = Controlador.Lista.Cast(Of View_Prod_Serv_Estoque_Min_Ideal)().Single()
                Linha.Estoque_Minimo = 3D
                Linha.Estoque_Ideal = 4D
                Controlador.Pesquisar()
                Assert.Same(Linha, Controlador.Lista.Cast(Of View_Prod_Serv_Estoque_Min_Ideal)().Single())
                Controlador.Gravar(9)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Filiais", {New Filiais With {.Ordem = 3, .Codigo = "1", .Nome = "Matriz"}}}})
        Assert.Single(Servidor.Comandos, Function(C) C.StartsWith("INSERT [dbo].[View_Prod_Serv_Estoque_Min_Ideal]"))
    End Sub

    ''' <summary>
    ''' A purchase order typed or confirmed (its stock effected) and not received is pending, in the product stock's list of
    ''' pending purchase orders (and a sales order not delivered in its list of sales orders) and in the pending orders
    ''' notice; an order undone by the movement its goods went by is not.
    ''' </summary>
    <Fact>
    Public Sub Pedido_De_Compra_Confirmado_E_Nao_Recebido_Segue_Pendente()
        Dim Pedido = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Entrada.Pedido_Compra))
        For Each Codigo In {Pedido, CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Pedido_Venda))}
            ' The order's own rule chosen (the query's switch sent True): not undone, instead of not effected.
            Dim Lista = Consultas_Traduzidas_Testes.Servidor(Sub() Call New Classe_ProdServ_Detalhe_Estoque().Pesquisar_Movimento(3, Codigo, 5, 0, 0, 0, False))
            Assert.Contains("[Desefetivado_Estoque]", Lista.Comandos.First().Substring(Lista.Comandos.First().IndexOf("WHERE")))
            Assert.Contains(True, Lista.Valores.First().Values)
        Next
        Dim Filtro As System.Linq.Expressions.LambdaExpression = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
                                                     Dim Consulta = DirectCast(New Classe_Aviso_Pedidos_Pendentes().Monta_Query_Pro(Contexto).Expression, System.Linq.Expressions.MethodCallExpression)
                                                     Filtro = DirectCast(DirectCast(Consulta.Arguments(0), System.Linq.Expressions.MethodCallExpression).Arguments(1), System.Linq.Expressions.UnaryExpression).Operand
                                                 End Using
                                             End Sub)
        Dim Pendente = Function(Efetivado As Boolean, Desefetivado As Boolean) CBool(Filtro.Compile().DynamicInvoke(New View_Movimento_Pesquisa With {.Ordem_Filial = 3, .Tipo = Pedido, .Estoque_Efetivado = Efetivado, .Desefetivado = Desefetivado}))
        Assert.Equal({True, True, False}, {Pendente(False, False), Pendente(True, False), Pendente(True, True)})
    End Sub

End Class

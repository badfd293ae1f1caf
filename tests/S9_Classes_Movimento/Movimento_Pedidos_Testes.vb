Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Movimento_Pedidos_Testes

    <Fact>
    Public Sub Cotacao_Item_Repetido_E_Por_Produto_Cor_E_Tamanho()
        Dim Lista = {New View_Movimento_Cotacao_Compra_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 2}}
        Assert.True(Classe_Movimento_Cotacao_Compra_Prod_Serv.Contem(Lista, New View_Movimento_Cotacao_Compra_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 2}))
        Assert.False(Classe_Movimento_Cotacao_Compra_Prod_Serv.Contem(Lista, New View_Movimento_Cotacao_Compra_Prod_Serv With {.Ordem_Prod_Serv = 7, .Ordem_Cor = 1, .Ordem_Tamanho = 3}))
        Assert.False(Classe_Movimento_Cotacao_Compra_Prod_Serv.Contem(Lista, Lista(0)))
    End Sub

    <Fact>
    Public Sub Cotacao_Item_Exige_Produto_E_Quantidade()
        Dim Sem_Produto = Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Cotacao_Compra_Prod_Serv.Validar_Item(New View_Movimento_Cotacao_Compra_Prod_Serv With {.Quantidade = 1}))
        Assert.Equal("Produto", Sem_Produto.Nome_Campo)
        Dim Sem_Quantidade = Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Cotacao_Compra_Prod_Serv.Validar_Item(New View_Movimento_Cotacao_Compra_Prod_Serv With {.Ordem_Prod_Serv = 7}))
        Assert.Equal("Quantidade", Sem_Quantidade.Nome_Campo)
        Classe_Movimento_Cotacao_Compra_Prod_Serv.Validar_Item(New View_Movimento_Cotacao_Compra_Prod_Serv With {.Ordem_Prod_Serv = 7, .Quantidade = 2})
    End Sub

    <Fact>
    Public Sub Entrada_De_Operacao_De_Pedido_De_Compra_E_Pedido_Para_A_Tela_De_Entradas()
        ' The order conversion registers the kind as Pedido_Compra; the purchase screen's order actions check Pedido_de_Compra.
        Dim Entrada As New Classe_Movimento_Entrada_Tela_Entrada()
        Entrada.Linha = New Movimento With {.Entrada_Saida = "E"}
        Entrada.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 3, .Entrada_Saida = "E", .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Entrada.Pedido_Compra))}
        Assert.True(Entrada.Linha.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Entrada.Pedido_de_Compra))
        Assert.False(Entrada.Linha.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Entrada.Consignado))
    End Sub

    <Fact>
    Public Sub Recebe_So_Transferencia_Efetivada_Para_A_Filial_E_Nao_Recebida()
        Dim Efetivada = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Transferencia.Efetivada)
        Dim Pendente = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Transferencia.Pendente)
        Classe_Transferencia_Entre_Filiais_Receber_Transferencia.Validar_Recebimento(New Movimento_Transferencias With {.Situacao = Efetivada, .Ordem_Filial_Para = 2}, 2)
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Transferencia_Entre_Filiais_Receber_Transferencia.Validar_Recebimento(New Movimento_Transferencias With {.Situacao = Pendente, .Ordem_Filial_Para = 2}, 2))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Transferencia_Entre_Filiais_Receber_Transferencia.Validar_Recebimento(New Movimento_Transferencias With {.Situacao = Efetivada, .Ordem_Filial_Para = 3}, 2))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Transferencia_Entre_Filiais_Receber_Transferencia.Validar_Recebimento(New Movimento_Transferencias With {.Situacao = Efetivada, .Ordem_Filial_Para = 2, .Ordem_Movimento_Entrada = 9}, 2))
    End Sub

    ''' <summary>
    ''' A confirmed purchase order transformed into a purchase is written as one of the operation chosen: the order and its
    ''' search row, which the entry search reads, take the purchase's kind, the row its operation; its item keeps counting in
    ''' the stock under an operation that moves stock and stops under one that does not.
    ''' </summary>
    <Fact>
    Public Sub Pedido_De_Compra_Transformado_Em_Compra_Grava_A_Operacao_E_O_Estoque_Dela()
        Dim Compra = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Entrada.Compra))
        For Each Operacao In {New Operacoes With {.Ordem = 7, .Nome = "Compra", .Entrada_Saida = "E", .Tipo = Compra, .Movimenta_Estoque = 1},
                              New Operacoes With {.Ordem = 8, .Nome = "Compra sem estoque", .Entrada_Saida = "E", .Tipo = Compra}}
            Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Dim Pedido As New Classe_Movimento_Entrada_Tela_Entrada
                    Pedido.Nova_Linha()
                    Pedido.Controlador_Operacoes.Linha = New Operacoes With {.Ordem = 3, .Entrada_Saida = "E", .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Entrada.Pedido_de_Compra))}
                    Dim Item = Pedido.Controlador_Itens.Instanciar_Linha()
                    Item.Linha_Banco_Dados.Ordem_Prod_Serv = 5
                    Item.Quantidade = 4D
                    Pedido.Controlador_Itens.Lista_Adiciona_Linha(Item)
                    Classe_Movimento.Marcar_Estoque_Efetivado(Pedido.Linha, Pedido.Controlador_Itens.Lista_Produtos_Sem_Excluidos, True)
                    Pedido.Gravar()
                    Pedido.Transforma_Pedido_Compra(Operacao)
                End Sub, New Dictionary(Of String, IEnumerable) From {{"Operacoes", {Operacao}}})

            Dim Pesquisa = Atualizacao(Servidor, "View_Movimento_Pesquisa"), Movimento = Atualizacao(Servidor, "Movimento")
            Assert.Equal({Compra, Compra, CStr(Operacao.Ordem)}, {Movimento("Tipo_Operacao"), Pesquisa("Tipo"), Pesquisa("Ordem_Operacao")}.Select(Function(V) CStr(V)))
            Dim Item_Gravado = Atualizacao(Servidor, "View_Movimento_Prod_Serv")
            Assert.Equal(If(Operacao.Movimenta_Estoque = 0, CObj(0D), Nothing), If(Item_Gravado.ContainsKey("Estoque_Efetivado"), Item_Gravado("Estoque_Efetivado"), Nothing))
        Next
    End Sub

    ''' <summary>The columns set by the last update of the table sent, with their values (none when it was not updated).</summary>
    Private Shared Function Atualizacao(Servidor As Sem_Servidor, Tabela As String) As Dictionary(Of String, Object)
        Dim Indice = Servidor.Comandos.FindLastIndex(Function(C) C.StartsWith("UPDATE [dbo].[" & Tabela & "]"))
        If Indice < 0 Then Return New Dictionary(Of String, Object)
        Dim Comando = Servidor.Comandos(Indice)
        Return Text.RegularExpressions.Regex.Matches(Comando.Substring(0, Comando.IndexOf("WHERE")), "\[(\w+)\] = (@\d+)").Cast(Of Text.RegularExpressions.Match)().
            ToDictionary(Function(M) M.Groups(1).Value, Function(M) Servidor.Valores(Indice)(M.Groups(2).Value))
    End Function

End Class

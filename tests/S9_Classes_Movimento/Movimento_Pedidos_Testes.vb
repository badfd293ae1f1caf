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

End Class

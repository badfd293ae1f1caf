Imports System.Collections.ObjectModel
Imports S9_Classes
Imports S9_Classes.Outros.Correcao_Erros.Correcao_Consignacoes
Imports Xunit

Public Class Correcao_Consignacao_Testes

    <Fact>
    Public Sub Acertos_Fecham_As_Consignacoes_Mais_Antigas_E_Marcar_Pega_So_As_Abertas()
        Dim Linha = Function(Sequencia As Integer, Data As Date, Produto As Integer, Enviado As Decimal) _
            New Linha_Consignacao_Relatorio With {.Sequencia = Sequencia, .Data = Data, .Ordem_Cli_For = 1, .Ordem_Prod_Serv = Produto, .Enviado = Enviado}
        Dim Tipo = Classe_Consignacoes_Relatorios.Tipos_Movimento_Consignacao.Devolucao
        Dim Consignados = {Linha(12, #5/10/2026#, 7, 4), Linha(10, #5/2/2026#, 7, 5), Linha(10, #5/2/2026#, 8, 1)}
        Dim Acertos = {(1, 7, 0, 0, 0, #5/20/2026#, Tipo, 6D), (1, 8, 0, 0, 0, #5/20/2026#, Tipo, 1D)}

        Assert.Equal({12}, Classe_Correcao_Consignacoes.Montar_Consignacoes(Consignados, Acertos, True).Select(Function(C) C.Sequencia))
        Dim Todas = Classe_Correcao_Consignacoes.Montar_Consignacoes(Consignados, Acertos, False)
        Assert.Equal({"10 0", "12 3"}, Todas.Select(Function(C) C.Sequencia & " " & C.Saldo))

        Dim Correcao As New Classe_Correcao_Consignacoes With {.Detalhe = New ObservableCollection(Of Detalhe.Correcao_ConsignacaoDetalhe)(Todas)}
        Correcao.Marcar_Corrigir()
        Assert.Equal({False, True}, Todas.Select(Function(C) C.Marcado))

        Todas(1).Itens(0).Devolvido += 2
        Todas(1).Calcular_Saldo_Consignacoes_Abertas()
        Assert.Equal(1D, Todas(1).Saldo)
    End Sub

    <Fact>
    Public Sub Concluir_Vende_O_Informado_E_Devolve_O_Resto_Do_Saldo()
        Dim Consignado As New Linha_Consignacao_Relatorio With {.Sequencia = 10, .Data = #5/2/2026#, .Ordem_Cli_For = 1, .Ordem_Prod_Serv = 7, .Codigo = "7", .Enviado = 5}
        Dim Tipo = Classe_Consignacoes_Relatorios.Tipos_Movimento_Consignacao.Devolucao
        Dim Consignacao = Classe_Correcao_Consignacoes.Montar_Consignacoes({Consignado}, {(1, 7, 0, 0, 0, #5/20/2026#, Tipo, 1D)}, True).Single()
        Consignado.Vendido += 3
        Consignacao.Calcular_Saldo_Consignacoes_Abertas()

        Dim Documentos = Classe_Consignacao.Documentos_Acerto(S9_Ambiente.Enumerador.Tipos_Operacao.Saida, Consignacao.Itens_Conclusao())
        Assert.Equal({"Devolucao True 1", "Efetivacao False 3"}, Documentos.Select(Function(D) D.Documento.ToString() & " " & D.Entrada & " " & D.Quantidades.Single().Value))
    End Sub

    ''' <summary>
    ''' The period chooses the consignments by their date, each still settled by the returns of all (the oldest first); kept
    ''' operations, a consignment's withdrawal is lowered by the balance its product held, an item left with nothing leaving it.
    ''' </summary>
    <Fact>
    Public Sub Periodo_Escolhe_As_Consignacoes_E_Mantendo_Operacoes_Retira_O_Saldo()
        Dim Linha = Function(Sequencia As Integer, Data As Date, Enviado As Decimal) _
            New Linha_Consignacao_Relatorio With {.Sequencia = Sequencia, .Data = Data, .Ordem_Cli_For = 1, .Ordem_Prod_Serv = 7, .Enviado = Enviado}
        Dim Devolucao = (1, 7, 0, 0, 0, #5/20/2026#, Classe_Consignacoes_Relatorios.Tipos_Movimento_Consignacao.Devolucao, 2D)
        Dim Consignados = {Linha(9, #5/10/2026#, 5), Linha(10, #5/20/2026#, 5)}
        Assert.Equal({"10 5"}, Classe_Correcao_Consignacoes.Montar_Consignacoes(Consignados, {Devolucao}, False, #5/15/2026#).Select(Function(C) C.Sequencia & " " & C.Saldo))
        Dim Antiga = Classe_Correcao_Consignacoes.Montar_Consignacoes(Consignados, {Devolucao}, False, Nothing, #5/10/2026#).Single()
        Assert.Equal(3D, Antiga.Saldo)

        Dim Retirada As New Classe_Movimento_Saida_Tela_Saida(True)
        Retirada.Linha = New S9_Classe_Dados.Movimento
        For Each Quantidade In {2D, 3D}
            Dim Item = Retirada.Controlador_Itens.Instanciar_Linha()
            Item.Linha_Banco_Dados.Ordem_Prod_Serv = 7
            Item.Quantidade = Quantidade
            Item.Linha_Banco_Dados.Estoque_Efetivado = Quantidade
            Retirada.Controlador_Itens.Lista_Adiciona_Linha(Item)
        Next
        Classe_Correcao_Consignacoes.Retirar_Saldo(Retirada.Controlador_Itens, Antiga.Itens_Conclusao())
        Dim Restante = Assert.Single(Retirada.Controlador_Itens.Lista_Sem_Excluidos)
        Assert.Equal(2D, Restante.Quantidade)
        Assert.Equal(2D, Restante.Linha_Banco_Dados.Estoque_Efetivado)
    End Sub

End Class

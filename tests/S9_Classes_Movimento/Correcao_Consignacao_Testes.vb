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

    ''' <summary>Concluir Marcados: a line's quantity typed before the operations are chosen recalculates it and goes on; Concluir refuses the missing operation.</summary>
    <Fact>
    Public Sub Quantidade_Digitada_Antes_Das_Operacoes_Recalcula_E_Concluir_Recusa_A_Operacao()
        Dim Consignado = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Consignado))
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"View_Movimento_Prod_Serv JOIN", {New With {.Ordem = 7, .Sequencia = 10, .Data = #5/2/2026#, .Entrada_Saida = "S",
            .Tipo_Da_Operacao = Consignado, .Tipo_Operacao = Consignado, .Ordem_Prod_Serv = 7, .Ordem_Cor = 0, .Ordem_Tamanho = 0, .Ordem_Edicao = 0, .Codigo = "7", .Nome = "Produto 7",
            .Quantidade = 5D, .Preco_Unitario = 2D}}}}
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Correcao As New Classe_Correcao_Consignacoes With {.Opcao_Retirar_Concluir = True}
                                                 Correcao.Detalhe_Cli_For.Desabilita_Buscas = True
                                                 Correcao.Detalhe_Cli_For.Valor_Salvar = 1
                                                 Correcao.Localizar(1, True).Wait()
                                                 Correcao.Marcar_Corrigir()
                                                 Dim Consignacao = Correcao.Detalhe.Single()
                                                 Consignacao.Itens(0).Vendido = 1
                                                 Consignacao.Calcular_Saldo_Consignacoes_Abertas()
                                                 Correcao.Verificar_Obrigatoriedade_Operacoes()
                                                 Assert.Equal(4D, Consignacao.Saldo)
                                                 Dim Recusa = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Correcao.Concluir().GetAwaiter().GetResult())
                                                 Assert.Equal("Operação Efetivação", Recusa.Nome_Campo)
                                             End Sub, Linhas)
    End Sub

End Class

Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Hub_Fiscal_Testes

    Private Shared Function Origem_Com_Itens() As Classe_Movimento_Saida_Tela_Saida
        Dim Origem As New Classe_Movimento_Saida_Tela_Saida
        Origem.Linha = New Movimento With {.Ordem = 7, .Ordem_Cli_For = 3, .Ordem_Filial = 2, .Entrada_Saida = "S", .Modelo_Nota = "55"}
        For Each Preco In {10D, 4D}
            Dim Item As New Movimento_Item_Saida
            Item.Linha_Banco_Dados.Tipo = "P"
            Item.Linha_Banco_Dados.Codigo_CFOP_Prod_NF = "5102"
            Item.Quantidade = 2D
            Item.Preco_Unitario = Preco
            Item.Linha_Banco_Dados.ICMS_Normal_Percentual = 18D
            Item.Linha_Banco_Dados.ICMS_Normal_Valor = 3.6D
            Origem.Controlador_Itens.Lista_Adiciona_Linha(Item)
        Next
        Return Origem
    End Function

    <Fact>
    Public Sub Nota_Complementar_Refere_A_Origem_Com_Itens_Zerados()
        Dim Complementar As New Classe_Movimento_NFe_Complementar(Tipos_Operacao.Saida)
        Complementar.Linha = New Movimento
        Complementar.Iniciar_Movimentacao_Nota_Complementar(Origem_Com_Itens())

        Assert.Equal(7, Complementar.Linha.Ordem_Movimento_Referenciado)
        Assert.Equal("2", Complementar.Linha.Finalidade)
        Assert.Equal(3, Complementar.Linha.Ordem_Cli_For)
        Dim Itens = Complementar.Controlador_Itens.Lista_Sem_Excluidos
        Assert.Equal(2, Itens.Count)
        Assert.All(Itens, Sub(I)
                              Assert.Equal(0D, I.Preco_Unitario)
                              Assert.Equal(0D, I.Linha_Banco_Dados.ICMS_Normal_Valor)
                              Assert.Equal(18D, I.Linha_Banco_Dados.ICMS_Normal_Percentual)
                              Assert.Equal("5102", I.Linha_Banco_Dados.Codigo_CFOP_Prod_NF)
                          End Sub)
        Assert.Equal(0D, Complementar.Linha.Preco_Final_Somado)
    End Sub

    <Fact>
    Public Sub Nota_Complementar_So_Vai_Gravada_E_Com_Valor_A_Complementar()
        Dim Complementar As New Classe_Movimento_NFe_Complementar(Tipos_Operacao.Saida)
        Complementar.Linha = New Movimento
        Complementar.Iniciar_Movimentacao_Nota_Complementar(Origem_Com_Itens())
        Dim Erro = Assert.Throws(Of InvalidOperationException)(Sub() Complementar.Validar_Enviar_Nota_Complementar())
        Assert.Contains("Grave", Erro.Message)

        Complementar.Linha.Ordem = 20
        Complementar.Linha_Nova = False
        Erro = Assert.Throws(Of InvalidOperationException)(Sub() Complementar.Validar_Enviar_Nota_Complementar())
        Assert.Contains("alterações", Erro.Message)

        Complementar.Movimento_Alterado = False
        Erro = Assert.Throws(Of InvalidOperationException)(Sub() Complementar.Validar_Enviar_Nota_Complementar())
        Assert.Contains("complementar", Erro.Message)
        Assert.Contains("Informe", Erro.Message)
    End Sub

    <Fact>
    Public Sub Relatorio_Entradas_Saidas_Exige_Filial_E_Periodo_Em_Ordem()
        Dim Relatorio As New Classe_Entradas_Saidas_Relatorio(Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada)
        Assert.True(Relatorio.Entradas)
        Assert.Equal("Filial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Pesquisar_Movimento_Entrada_Saida()).Nome_Campo)

        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Salvar = 1
        Relatorio.Data_Inicial = New Date(2024, 5, 10)
        Relatorio.Data_Final = New Date(2024, 5, 1)
        Assert.Equal("Data Inicial", Assert.Throws(Of Campo_Incorreto)(Sub() Relatorio.Pesquisar_Movimento_Entrada_Saida()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Relatorio_Entradas_Saidas_Nao_Repete_Operacao()
        Dim Relatorio As New Classe_Entradas_Saidas_Relatorio(Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Rel_Entradas)
        Dim Venda As New Operacoes With {.Ordem = 1, .Nome = "Venda"}
        Assert.Equal("", Relatorio.Adicionar_Operacao_Lista_Selecionadas({Venda}))
        Dim Erro = Relatorio.Adicionar_Operacao_Lista_Selecionadas({New Operacoes With {.Ordem = 1, .Nome = "Venda"}, New Operacoes With {.Ordem = 2, .Nome = "Troca"}})
        Assert.Contains("Venda", Erro)
        Assert.Equal(2, Relatorio.Lista_Operacoes_Selecionadas.Count)
        Relatorio.Remover_Operacao_Lista_Selecionadas({Venda})
        Assert.Single(Relatorio.Lista_Operacoes_Selecionadas)
    End Sub

    ''' <summary>
    ''' A complementary note of freight 10 and accessory expenses 5, typed on its items where its other values panel binds
    ''' them, is written with them in its totals, and may then be sent.
    ''' </summary>
    <Fact>
    Public Sub Nota_Complementar_De_Frete_E_Despesas_Os_Totaliza()
        Const Painel = "UC_NFe_Complementar_Detalhes_Outros"
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Complementar As New Classe_Movimento_NFe_Complementar(Tipos_Operacao.Saida)
                Complementar.Nova_Linha()
                Complementar.Iniciar_Movimentacao_Nota_Complementar(Origem_Com_Itens())
                Dim Itens = Complementar.Controlador_Itens.Lista_Sem_Excluidos
                Campos_Ligados_Testes.Escrever(Itens(0), Campos_Ligados_Testes.Caminho(Painel, "Valor_Frete", "Valor"), 10D)
                Campos_Ligados_Testes.Escrever(Itens(1), Campos_Ligados_Testes.Caminho(Painel, "Valor_DA", "Valor"), 5D)
                Call New Movimento_NFe_Complementar_DAL().Gravar(Complementar)
                Complementar.Validar_Enviar_Nota_Complementar()
            End Sub)
        Dim Nota = Servidor.Inserida("Movimento")
        Assert.Equal({10D, 5D, 15D}, {Nota("Frete_Valor_Somado"), Nota("Despesa_Acessoria"), Nota("Preco_Final_Somado")}.Select(Function(V) CDec(V)))
    End Sub

End Class

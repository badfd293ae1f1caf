Imports S9_Classes
Imports Xunit

Public Class Verificar_Impostos_XML_Testes

    <Fact>
    Public Sub CST_PIS_Escolhido_Vai_Aos_Itens_De_Cada_CFOP_Da_Nota()
        Dim Entrada As New Classe_Movimento_Entrada_Tela_Entrada
        Entrada.Linha = New S9_Classe_Dados.Movimento
        Dim Itens As New List(Of Movimento_Item)
        For Each Dados In {({"1102", "00"}), ({"1102", "60"}), ({"1403", "00"}), ({"1403", "00"})}
            Dim Item As New Movimento_Item_Entrada
            Item.Linha_Banco_Dados.Tipo = "P"
            Item.Linha_Banco_Dados.Codigo_CFOP_Prod_NF = Dados(0)
            Item.Linha_Banco_Dados.ICMS_CST_CSOSN = Dados(1)
            Entrada.Controlador_Itens.Lista_Adiciona_Linha(Item)
            Itens.Add(Item)
        Next
        Itens(3).Linha_Banco_Dados.Linha_Excluida = True

        Dim Nota As New ES_Tabela_Nota(Entrada)
        Assert.Equal({"1102", "1403"}, Nota.Entradas.Select(Function(E) E.CFOP).ToArray())
        Assert.Single(Nota.Entradas(0).Partidas_ICMS_ST)

        Dim CST = PIS_COFINS_CST.Tabela().First(Function(C) C.Codigo = "50")
        For Each E In Nota.Entradas
            For Each P In E.Partidas_Produto
                P.Dados_PIS_COFINS.CST_PIS = CST
            Next
        Next
        Assert.Equal({"50", "50", "50"}, Itens.Take(3).Select(Function(I) I.Linha_Banco_Dados.PIS_COFINS_CST).ToArray())
        Assert.Null(Itens(3).Linha_Banco_Dados.PIS_COFINS_CST)
    End Sub

    ''' <summary>
    ''' The Outros tab shows the item's CFOP (1102) with its name, and 1403 typed in its CFOP box becomes the item's CFOP:
    ''' its key, code and name, and the note's CFOP.
    ''' </summary>
    <Fact>
    Public Sub CFOP_Digitado_Na_Aba_Outros_Vai_Ao_Item()
        Const Tela = "UC_Movimento_Verificar_Impostos_XML_Outros"
        Dim Item As New Movimento_Item_Entrada
        Dim Linha = Item.Linha_Banco_Dados
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Linha.Ordem_CFOP_Prod_NF = 5
                Assert.Equal("Compra", Campos_Ligados_Testes.Ler(Item, Campos_Ligados_Testes.Caminho(Tela, "CFOP_Nome", "Text")))
            End Sub, New Dictionary(Of String, IEnumerable) From {{"CFOP", {New S9_Classe_Dados.CFOP With {.Ordem = 5, .Codigo = "1102", .Nome = "Compra"}}}})
        Consultas_Traduzidas_Testes.Servidor(
            Sub() Campos_Ligados_Testes.Escrever(Item, Campos_Ligados_Testes.Caminho(Tela, "CFOP", "Text"), "1403"),
            New Dictionary(Of String, IEnumerable) From {{"CFOP", {New S9_Classe_Dados.CFOP With {.Ordem = 8, .Codigo = "1403", .Nome = "Compra com ST"}}}})
        Assert.Equal(8, Linha.Ordem_CFOP_Prod_NF)
        Assert.Equal({"1403", "Compra com ST", "1403"}, {Linha.Codigo_CFOP_Prod_NF, Linha.Nome_CFOP_Prod_NF, Linha.CFOP_NF})
    End Sub

End Class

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

End Class

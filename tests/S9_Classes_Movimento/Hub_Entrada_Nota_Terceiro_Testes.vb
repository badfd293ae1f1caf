Imports System.IO
Imports S9_Classes
Imports Xunit

Public Class Hub_Entrada_Nota_Terceiro_Testes

    <Fact>
    Public Sub Data_De_Emissao_Confere_Com_Ano_E_Mes_Da_Chave()
        Dim Chave = "35" & "2403" & New String("1"c, 38)
        Assert.Equal("", Classe_Movimento_Entrada_Tela_Entrada.Data_Emissao_Contra_Chave(Chave, New Date(2024, 3, 15)))
        Assert.NotEqual("", Classe_Movimento_Entrada_Tela_Entrada.Data_Emissao_Contra_Chave(Chave, New Date(2024, 4, 1)))
        Assert.Equal("", Classe_Movimento_Entrada_Tela_Entrada.Data_Emissao_Contra_Chave("123", New Date(2024, 4, 1)))
    End Sub

    ''' <summary>
    ''' Two purchases in a row on one controller, each saved as F2 does: the first, with the supplier's note 00401 typed (as the
    ''' XML import fills it), is written with it (a row of kind T); the second, its note given a series but no number, writes
    ''' none. Each new purchase starts with an empty note.
    ''' </summary>
    <Fact>
    Public Sub Nota_Do_Fornecedor_Vai_Com_A_Entrada_E_Nao_Passa_A_Seguinte()
        Dim Notas_Novas As New List(Of String)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Compra As New Classe_Movimento_Entrada_Tela_Entrada
                For Each Numero In {"00401", Nothing}
                    Compra.Nova_Linha()
                    Notas_Novas.Add(Compra.Nota_Terceiro.Numero & Compra.Nota_Terceiro.Serie)
                    Compra.Nota_Terceiro.Numero = Numero
                    Compra.Nota_Terceiro.Serie = "1"
                    Dim Item = Compra.Controlador_Itens.Instanciar_Linha()
                    Item.Linha_Banco_Dados.Ordem_Prod_Serv = 5
                    Item.Quantidade = 1D
                    Compra.Controlador_Itens.Lista_Adiciona_Linha(Item)
                    Compra.Gravar()
                Next
                Compra.Nova_Linha()
                Notas_Novas.Add(Compra.Nota_Terceiro.Numero & Compra.Nota_Terceiro.Serie)
            End Sub)
        Assert.Equal({"", "", ""}, Notas_Novas)
        Dim Notas = Enumerable.Range(0, Servidor.Comandos.Count).Where(Function(I) Servidor.Comandos(I).StartsWith("INSERT [dbo].[Movimento_Documentos_Fiscais]")).Select(Function(I) Servidor.Valores(I)).ToList()
        Assert.Equal({"00401", "T", CStr(Servidor.Inserida("Movimento")("Ordem"))}, {Notas.Single()("Numero"), Notas.Single()("Tipo_Documento"), Notas.Single()("Ordem_Movimento")}.Select(Function(V) CStr(V)))
    End Sub

    <Fact>
    Public Sub Produto_De_Outro_Fornecedor_So_Quando_O_Cadastro_Nomeia_Fornecedores()
        Assert.False(Classe_Movimento_Item_Entrada_Tela_Entrada.Fornecedor_Diferente(New List(Of Integer), 5))
        Assert.False(Classe_Movimento_Item_Entrada_Tela_Entrada.Fornecedor_Diferente(New List(Of Integer) From {4, 5}, 5))
        Assert.True(Classe_Movimento_Item_Entrada_Tela_Entrada.Fornecedor_Diferente(New List(Of Integer) From {4}, 5))
    End Sub

    <Fact>
    Public Sub Arquivo_De_Transferencia_Lido_Traz_Os_Itens_Gravados()
        Dim Arquivo As New Arquivo_Transferencia With {.Ordem_Filial_Origem = 2, .Sequencia = 125}
        Arquivo.Itens.Add(New Arquivo_Transferencia.Item With {.Ordem_Prod_Serv = 9, .Codigo = "A1", .Ordem_Cor = 3, .Quantidade = 2.5D, .Preco_Unitario = 10})
        Dim Fluxo As New MemoryStream
        Arquivo.Gravar(Fluxo)
        Fluxo.Position = 0
        Dim Lido = Arquivo_Transferencia.Ler(Fluxo)
        Assert.Equal(125, Lido.Sequencia)
        Assert.Equal(9, Lido.Itens.Single().Ordem_Prod_Serv)
        Assert.Equal(2.5D, Lido.Itens.Single().Quantidade)
    End Sub

    <Fact>
    Public Sub Linha_Do_Arquivo_Texto_Traz_Codigo_Quantidade_E_Preco_Opcional()
        Dim Linha = Classe_Movimento_Entrada_Tela_Entrada.Ler_Linha_Texto("A10; 2,5; 10,90")
        Assert.Equal("A10", Linha.Item1)
        Assert.Equal(2.5D, Linha.Item2)
        Assert.Equal(10.9D, Linha.Item3.Value)
        Assert.False(Classe_Movimento_Entrada_Tela_Entrada.Ler_Linha_Texto("B7" & vbTab & "3").Item3.HasValue)
        Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Function() Classe_Movimento_Entrada_Tela_Entrada.Ler_Linha_Texto("B7;x"))
    End Sub

    <Fact>
    Public Sub Grade_Do_XML_Falta_O_Que_Os_Itens_Nao_Cobrem()
        Assert.Equal(4D, Classe_Importacao_Xml_Grades.Restante(10, {2D, 4D}))
        Assert.Equal(0D, Classe_Importacao_Xml_Grades.Restante(5, {3D, 4D}))
    End Sub

End Class

Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Lote_Item_Testes

    ''' <summary>
    ''' A purchase of product 5, one item of Quantidade whose lots and serial numbers Lancar types, written by the entry's
    ''' save with no server; the save told no error.
    ''' </summary>
    Friend Shared Function Compra_Gravada(Quantidade As Decimal, Lancar As Action(Of Classe_Movimento_Entrada_Tela_Entrada, Movimento_Item)) As Sem_Servidor
        Dim Erro As Exception = New Exception("Não gravou.")
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Compra As New Classe_Movimento_Entrada_Tela_Entrada
                AddHandler Compra.Gravacao_Concluida, Sub(E) Erro = E
                Compra.Nova_Linha()
                Dim Item = Compra.Controlador_Itens.Instanciar_Linha()
                Item.Linha_Banco_Dados.Ordem_Prod_Serv = 5
                Item.Quantidade = Quantidade
                Lancar(Compra, Item)
                Compra.Controlador_Itens.Lista_Adiciona_Linha(Item)
                Compra.Gravar_Linha()
            End Sub)
        Assert.Null(Erro)
        Return Servidor
    End Function

    ''' <summary>
    ''' Two lots typed one after the other in the item's lot panel, whose boxes write the item's lot controller's Linha
    ''' (L-77 10, then L-88 5, each "Adicionar"), and a blank one refused: the item keeps both, the panel's count check finds
    ''' 5 of its 15 missing, then none, and the purchase writes both lots with their own quantities counting in the stock.
    ''' </summary>
    <Fact>
    Public Sub Dois_Lotes_Adicionados_No_Item_Sao_Gravados_Na_Compra()
        Dim Falta As New List(Of Decimal)
        Dim Servidor = Compra_Gravada(15D,
            Sub(Compra, Item)
                Dim Lotes = Item.Controlador_Movimento_Item_Lote
                ' The row the panel's boxes are bound to, taken again only when Linha is announced.
                Dim Caixas = Lotes.Linha
                AddHandler Lotes.PropertyChanged, Sub(S, E) If E.PropertyName = "Linha" Then Caixas = Lotes.Linha
                For Each Lote In {Tuple.Create("L-77", 10D), Tuple.Create("L-88", 5D)}
                    Caixas.Lote = Lote.Item1
                    Caixas.Quantidade_Itens = Lote.Item2
                    Lotes.Gravar_Linha()
                    Falta.Add(Item.Linha_Banco_Dados.Quantidade_Falta_Lote)
                Next
                Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Lotes.Gravar_Linha())
                Classe_Movimento.Marcar_Estoque_Efetivado(Compra.Linha, {Item}, True)
            End Sub)

        Assert.Equal({5D, 0D}, Falta)
        Dim Gravados = Servidor.Comandos.Select(Function(C, I) If(C.StartsWith("INSERT [dbo].[View_Movimento_Prod_Serv_Lote]("), Servidor.Valores(I), Nothing)).Where(Function(V) V IsNot Nothing)
        Assert.Equal({"L-77 10 10", "L-88 5 5"}, Gravados.Select(Function(V) V("Lote") & " " & CDec(V("Quantidade_Itens")) & " " & CDec(V("Estoque_Efetivado"))))
    End Sub

End Class

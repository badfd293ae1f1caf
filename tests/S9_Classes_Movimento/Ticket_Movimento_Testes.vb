Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Ticket_Movimento_Testes

    <Fact>
    Public Sub Ticket_Traz_Numero_E_Data_Da_Venda_Os_Itens_E_O_Total()
        Dim Venda As New Movimento With {.Sequencia = 12, .Data = New Date(2026, 3, 5), .Preco_Final_Somado = 20D}
        Dim Item As New Movimento_Item_Saida
        Item.Linha_Banco_Dados.Codigo = "A1"
        Item.Quantidade = 2
        Item.Preco_Unitario = 10D

        Dim Linhas = Classe_Movimento_Ticket.Montar_Linhas(Venda, {Item})
        Assert.Equal("Venda Seq.: 12  05/03/2026", Linhas(0))
        Assert.Equal(3, Linhas.Count)
    End Sub

End Class

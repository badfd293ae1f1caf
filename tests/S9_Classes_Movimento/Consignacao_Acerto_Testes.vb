Imports S9_Classes
Imports Xunit

Public Class Consignacao_Acerto_Testes

    <Fact>
    Public Sub Acerto_Nao_Passa_O_Saldo_Consignado()
        Dim Item As New Consignacao_AcertoDetalhe With {.Prod_Serv_Codigo = "10", .Quantidade_Saldo = 5, .Preco_Unitario = 2.5D}
        Item.Quantidade_Devolvida = 2
        Item.Quantidade_Efetivada = 3
        Item.Validar_Saldo()
        Assert.Equal(0D, Item.Quantidade_Restante)
        Assert.Equal(7.5D, Item.Valor_Efetivado)
        Item.Quantidade_Consignada = 1
        Assert.Throws(Of S9_Excecao.Consignacao.Saldo_ErradoException)(Sub() Item.Validar_Saldo())
    End Sub

End Class

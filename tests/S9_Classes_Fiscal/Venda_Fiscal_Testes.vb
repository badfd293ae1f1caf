Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Venda_Fiscal_Testes

    <Fact>
    Public Sub Cupom_Da_Venda_Fiscal_So_Se_Totaliza_Com_Itens_Na_Impressora()
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida_Fiscal
        Venda.Linha = New Movimento With {.Entrada_Saida = "S"}
        Assert.Throws(Of Lista_Esta_Vazia)(Sub() Venda.Totaliza_Cupom_Fiscal(0D))

        Dim Item As New Movimento_Item_Saida
        Item.Quantidade = 1D
        Item.Preco_Unitario = 10D
        Venda.Controlador_Itens.Lista_Adiciona_Linha(Item)
        Assert.Throws(Of ImpressoraFiscalException)(Sub() Venda.Totaliza_Cupom_Fiscal(1D))
        Assert.False(Venda.Cupom_Totalizado)
    End Sub

End Class

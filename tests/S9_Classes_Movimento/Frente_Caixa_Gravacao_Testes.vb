Imports S9_Classes
Imports Xunit

Public Class Frente_Caixa_Gravacao_Testes

    Private Shared Function Item(Quantidade As Decimal, Estoque_Efetivado As Decimal) As Movimento_Item
        Dim Novo As New Movimento_Item_Saida
        Novo.Quantidade = Quantidade
        Novo.Linha_Banco_Dados.Estoque_Efetivado = Estoque_Efetivado
        Return Novo
    End Function

    <Fact>
    Public Sub Venda_Com_Estoque_Efetivado_Aponta_Itens_Com_Quantidade_Alterada()
        Dim Alterado = Item(3D, 2D)
        Dim Alterados = Classe_Movimento_Entrada_Saida.Itens_Alterados({Item(2D, 2D), Alterado})
        Assert.Equal(1, Alterados.Count)
        Assert.Same(Alterado, Alterados(0))
    End Sub

End Class

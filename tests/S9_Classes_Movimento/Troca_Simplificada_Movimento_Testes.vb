Imports S9_Classes
Imports Xunit

Public Class Troca_Simplificada_Movimento_Testes

    Private Shared Function Item(Quantidade As Decimal, Preco As Decimal, Desconto_Percentual As Decimal) As Movimento_Item
        Dim Novo As New Movimento_Item_Entrada
        Novo.Quantidade = Quantidade
        Novo.Preco_Unitario = Preco
        Novo.Desconto_Percentual = Desconto_Percentual
        Return Novo
    End Function

    <Fact>
    Public Sub Valor_Trocado_Soma_Os_Itens_Devolvidos_Com_Desconto()
        Dim Totais = Classe_Movimento_Saida_Tela_Saida.Totalizar_Trocados({Item(2D, 10D, 10D), Item(1D, 5D, 0D)})
        Assert.Equal(23D, Totais.Valor)
        Assert.Equal(3D, Totais.Quantidade)
    End Sub

End Class

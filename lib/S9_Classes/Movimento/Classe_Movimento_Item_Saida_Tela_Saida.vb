''' <summary>
''' The items of a movement of the sale screens.
''' </summary>
Public Class Classe_Movimento_Item_Saida_Tela_Saida
    Inherits Classe_Movimento_Item(Of Movimento_Item_Saida)

    ''' <summary>An item that a product paying royalties brings into the sale: the item header adds it (or edits it when stored).</summary>
    Public Event Adicionar_Item_Produto_Paga_Royalt(Item As Movimento_Item_Saida)

    ''' <summary>Hands the item header the royalty item of a product that pays royalties.</summary>
    Public Sub Adicionar_Item_Royalt(Item As Movimento_Item_Saida)
        RaiseEvent Adicionar_Item_Produto_Paga_Royalt(Item)
    End Sub

End Class

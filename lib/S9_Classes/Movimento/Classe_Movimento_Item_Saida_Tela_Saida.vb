''' <summary>
''' The items of a movement of the sale screens.
''' </summary>
Public Class Classe_Movimento_Item_Saida_Tela_Saida
    Inherits Classe_Movimento_Item(Of Movimento_Item_Saida)

End Class

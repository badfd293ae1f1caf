''' <summary>
''' The items of a movement of the purchase (entry) screen.
''' </summary>
Public Class Classe_Movimento_Item_Entrada_Tela_Entrada
    Inherits Classe_Movimento_Item(Of Movimento_Item_Entrada)

End Class

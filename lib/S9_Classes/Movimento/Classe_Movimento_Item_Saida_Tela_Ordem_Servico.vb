''' <summary>
''' The items of a movement of the service order screens.
''' </summary>
Public Class Classe_Movimento_Item_Saida_Tela_Ordem_Servico
    Inherits Classe_Movimento_Item(Of Movimento_Item_Saida)

End Class

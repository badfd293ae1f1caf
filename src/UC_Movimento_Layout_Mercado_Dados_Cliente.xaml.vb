''' <summary>
''' Pairs with the XAML x:Class, so rename both together or they won't merge.
''' </summary>
Public Class UC_Movimento_Layout_Mercado_Dados_Cliente

End Class

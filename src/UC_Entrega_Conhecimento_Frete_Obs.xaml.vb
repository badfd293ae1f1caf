''' <summary>
''' Declares this view's class with no members of its own.
''' </summary>
Public Class UC_Entrega_Conhecimento_Frete_Obs

End Class

''' <summary>
''' Declares the class with no members, fields or handlers of its own.
''' </summary>
Public Class Ajuda_Estoque_Disponivel_Rel

End Class

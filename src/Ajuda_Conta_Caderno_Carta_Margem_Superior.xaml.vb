''' <summary>
''' Declares this class with an empty body: no fields, properties or handlers.
''' </summary>
Public Class Ajuda_Conta_Caderno_Carta_Margem_Superior
End Class

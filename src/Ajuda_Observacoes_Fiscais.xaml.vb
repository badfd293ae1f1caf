''' <summary>
''' Declares the class with no members, fields or behavior of its own.
''' </summary>
Public Class Ajuda_Observacoes_Fiscais

End Class

''' <summary>
''' Declares the class with no members, so it adds no code-level behavior.
''' </summary>
Public Class Ajuda_Chave_NFe

End Class

''' <summary>
''' Declares this class with no members of its own.
''' </summary>
Public Class UC_Minha_Lista_Conta_Caderno

End Class

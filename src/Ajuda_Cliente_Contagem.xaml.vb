''' <summary>
''' Declares the help class for client counting, with no members of its own.
''' </summary>
Public Class Ajuda_Cliente_Contagem

End Class

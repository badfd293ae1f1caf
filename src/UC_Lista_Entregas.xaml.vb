''' <summary>
''' Declares the class with no members, fields or logic of its own.
''' </summary>
Public Class UC_Lista_Entregas
End Class

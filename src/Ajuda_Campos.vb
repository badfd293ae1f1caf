''' <summary>
''' The class body is empty and declares no members of its own.
''' </summary>
Public Class Ajuda_Campos

End Class

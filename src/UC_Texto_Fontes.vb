''' <summary>
''' The class body is empty and declares no members here.
''' </summary>
Public Class UC_Texto_Fontes
End Class

''' <summary>
''' Declares the class with an empty body, adding no members here.
''' </summary>
Public Class Tela_SAT_Atualizar

End Class

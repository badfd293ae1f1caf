''' <summary>
''' Declares the Tela_Movimento_2 class with an empty body, adding no members.
''' </summary>
Public Class Tela_Movimento_2

End Class

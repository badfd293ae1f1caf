''' <summary>
''' Declares no members here, so it adds no behavior of its own.
''' </summary>
Public Class Ajuda_Retirar_Titulos_Protesto

End Class

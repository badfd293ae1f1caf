''' <summary>
''' Declares an empty class, so it adds no behavior of its own.
''' </summary>
Public Class Ajuda_Modo_Automatico_Consulta1

End Class

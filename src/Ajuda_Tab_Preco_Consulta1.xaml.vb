''' <summary>
''' Declares an empty class, so it adds no behavior of its own.
''' </summary>
Public Class Ajuda_Tab_Preco_Consulta1

End Class

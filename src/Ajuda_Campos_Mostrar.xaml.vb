''' <summary>
''' Declares an empty class, so it adds no behavior of its own.
''' </summary>
Public Class Ajuda_Campos_Mostrar

End Class

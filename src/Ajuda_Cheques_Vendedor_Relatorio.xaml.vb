''' <summary>
''' Its body is empty, declaring no state, methods or event-handling logic at all.
''' </summary>
Public Class Ajuda_Cheques_Vendedor_Relatorio
End Class

''' <summary>
''' Declares the class with an empty body, adding no fields, methods or event handlers.
''' </summary>
Public Class Ajuda_Cheques_Devolvidos_Relatorio
End Class

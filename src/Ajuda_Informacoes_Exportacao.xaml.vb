''' <summary>
''' Declares the class without adding any fields, methods or event handlers of its own.
''' </summary>
Public Class Ajuda_Informacoes_Exportacao

End Class

''' <summary>
''' Declares this class with no fields, methods or event handlers.
''' </summary>
Public Class Ajuda_Conta_Caderno_Saida_Gerada_Fechamento

End Class

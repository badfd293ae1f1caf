''' <summary>
''' Declares the class without adding any fields, methods or event handlers of its own.
''' </summary>
Public Class Tela_Saidas_Configuracoes_Recebimento

End Class

''' <summary>
''' Declares no members here, yet is shown as the help popup for the recipient indicator.
''' </summary>
Public Class Ajuda_NFe_Destinadas_Indicador_Destinatario

End Class

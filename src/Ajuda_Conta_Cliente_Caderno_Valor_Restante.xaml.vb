''' <summary>
''' Help popup without code-behind. Display and closing come from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Conta_Cliente_Caderno_Valor_Restante

End Class

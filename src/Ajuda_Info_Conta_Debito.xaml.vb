''' <summary>
''' Help popup without code-behind. Display and closing come from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Info_Debito

End Class

''' <summary>
''' Base type JaltaRioPopup comes from the root element of the XAML.
''' </summary>
Public Class Ajuda_Diferencas_Contagem
End Class

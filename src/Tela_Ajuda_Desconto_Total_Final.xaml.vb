''' <summary>
''' No Inherits here: the base type comes from the XAML root JaltaRioPopup; any other would conflict.
''' </summary>
Public Class Tela_Ajuda_Desconto_Total_Final

End Class

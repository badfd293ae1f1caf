''' <summary>
''' The face of a help button (a round "?"): placed inside the ContentControl whose click opens the help popup.
''' </summary>
Public Class Ajuda_Botao_Padrao

End Class

''' <summary>
''' Popup whose code-behind adds nothing to the inherited JaltaRioPopup behavior.
''' </summary>
Public Class Ajuda_Contas_Receber_Praca_Comp
    Inherits JaltaRioControls.JaltaRioPopup
End Class

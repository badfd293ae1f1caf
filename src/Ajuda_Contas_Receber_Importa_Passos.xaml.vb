''' <summary>
''' Popup whose code-behind adds nothing to the inherited JaltaRioPopup behavior.
''' </summary>
Public Class Ajuda_Contas_Receber_Importa_Passos
    Inherits JaltaRioControls.JaltaRioPopup

End Class

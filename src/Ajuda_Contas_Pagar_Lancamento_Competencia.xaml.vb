''' <summary>
''' Popup whose code-behind adds nothing to the inherited JaltaRioPopup behavior.
''' </summary>
Public Class Ajuda_Contas_Pagar_Lancamento_Competencia
    Inherits JaltaRioControls.JaltaRioPopup

End Class

''' <summary>
''' Popup whose code-behind adds nothing to the inherited JaltaRioPopup behavior.
''' </summary>
Public Class Ajuda_Competencia_Lancamento
    Inherits JaltaRioControls.JaltaRioPopup


End Class

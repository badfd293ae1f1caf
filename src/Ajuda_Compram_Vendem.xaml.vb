Option Strict Off
Option Explicit On


''' <summary>
''' Popup with no behaviour beyond JaltaRioPopup; its markup declares no content.
''' </summary>
Public Class Ajuda_Compram_Vendem
    Inherits JaltaRioControls.JaltaRioPopup

End Class

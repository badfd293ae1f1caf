''' <summary>
''' Popup type that adds no members and takes all its behavior from its JaltaRioPopup base.
''' </summary>
Public Class Ajuda_Ver_Telas
    Inherits JaltaRioControls.JaltaRioPopup
End Class

''' <summary>
''' Help pop-up with no behaviour of its own beyond JaltaRioPopup.
''' </summary>
Public Class Ajuda_Nota_Promissoria
    Inherits JaltaRioControls.JaltaRioPopup

End Class

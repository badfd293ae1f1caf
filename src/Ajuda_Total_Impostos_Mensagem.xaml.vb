''' <summary>
''' Help pop-up with no behaviour of its own beyond JaltaRioPopup.
''' </summary>
Public Class Ajuda_Total_Impostos_Mensagem
    Inherits JaltaRioControls.JaltaRioPopup

End Class

' Declares a popup type that inherits all behavior from JaltaRioPopup and adds nothing.
Imports JaltaRioControls

Public Class Ajuda_Conta_Caderno_Carta_Formatacao
    Inherits JaltaRioPopup
End Class

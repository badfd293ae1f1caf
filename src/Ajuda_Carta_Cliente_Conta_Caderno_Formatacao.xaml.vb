' Declares a popup type that inherits all behavior from JaltaRioPopup and adds nothing.
Imports JaltaRioControls

Public Class Ajuda_Carta_Cliente_Conta_Caderno_Formatacao
    Inherits JaltaRioPopup
End Class

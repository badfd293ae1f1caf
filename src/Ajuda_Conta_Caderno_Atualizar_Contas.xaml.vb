' Declares a popup type that inherits all behavior from JaltaRioPopup and adds nothing.
Imports JaltaRioControls

Public Class Ajuda_Conta_Caderno_Atualizar_Contas
    Inherits JaltaRioPopup
End Class

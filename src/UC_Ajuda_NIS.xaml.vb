' Declares a popup that adds nothing to the inherited JaltaRioPopup behavior.
Imports JaltaRioControls

Public Class UC_Ajuda_NIS
    Inherits JaltaRioPopup

End Class

' Code-behind for a help popup that adds nothing to its JaltaRioPopup base.
Imports JaltaRioControls

Public Class Ajuda_Rel_Saldos
    Inherits JaltaRioPopup

End Class

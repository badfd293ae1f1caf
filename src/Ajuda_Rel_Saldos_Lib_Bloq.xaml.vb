' Code-behind for a second help popup that adds nothing to its JaltaRioPopup base.
Imports JaltaRioControls

Public Class Ajuda_Rel_Saldos_Lib_Bloq
    Inherits JaltaRioPopup

End Class

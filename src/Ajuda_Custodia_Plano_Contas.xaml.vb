' Code-behind for a popup control with no members of its own.
Imports JaltaRioControls

Public Class Ajuda_Custodia_Plano_Contas
    Inherits JaltaRioPopup
End Class

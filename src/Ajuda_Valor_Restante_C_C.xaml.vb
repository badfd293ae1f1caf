' Code-behind for a popup control that adds no members.
Imports JaltaRioControls

Public Class Ajuda_Valor_Restante_C_C
    Inherits JaltaRioPopup

End Class

' Empty code-behind for a help popup built on JaltaRioPopup.
Imports JaltaRioControls

Public Class Ajuda_Nome_Empresa
    Inherits JaltaRioPopup

End Class

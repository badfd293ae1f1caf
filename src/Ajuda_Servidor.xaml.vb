' Empty code-behind for another help popup built on JaltaRioPopup.
Imports JaltaRioControls

Public Class Ajuda_Servidor
    Inherits JaltaRioPopup

End Class

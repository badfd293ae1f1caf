' Declares a class whose behaviour comes entirely from the inherited JaltaRioPopup.
Imports JaltaRioControls

Public Class Ajuda_Data_Rel_Contas_Pagas
    Inherits JaltaRioPopup

End Class

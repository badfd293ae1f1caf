Imports JaltaRioControls

''' <summary>
''' The base type must match the JaltaRioPopup root in the markup; the help text comes only from
''' resource bindings there.
''' </summary>
Public Class Ajuda_Xmls_Adicionais
    Inherits JaltaRioPopup

End Class

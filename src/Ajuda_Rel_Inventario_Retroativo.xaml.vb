' Declares a popup type with no members of its own, so all of its behavior comes from
' JaltaRioPopup.
Imports System.Windows.Controls
Imports JaltaRioControls

Public Class Ajuda_Rel_Inventario_Retroativo : Inherits JaltaRioPopup

End Class

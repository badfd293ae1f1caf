' Popup type that adds nothing to JaltaRioPopup; the Carne settings control opens it from button
' B_Ajuda_Cod_Barras_Carne_Argox.
Imports JaltaRioControls
Imports System.Windows

Public Class Ajuda_Cod_Barras_Carne_Argox
    Inherits JaltaRioControls.JaltaRioPopup
End Class

Imports JaltaRioControls
Imports S9_Telas.Lib

''' <summary>
''' Opened by the custody screen; Mostrar and Situacao come from its JaltaRioPopup root.
''' </summary>
Public Class Ajuda_Valor_Restante

End Class

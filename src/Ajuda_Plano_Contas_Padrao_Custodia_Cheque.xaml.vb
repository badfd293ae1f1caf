Imports JaltaRioControls
Imports S9_Telas.Lib

''' <summary>
''' Opened by the custody screen; Mostrar and Situacao come from its JaltaRioPopup root.
''' </summary>
Public Class Ajuda_Plano_Contas_Padrao_Custodia_Cheque

End Class

Imports JaltaRioControls
Imports S9_Telas.Lib

''' <summary>
''' Help pop-up whose behaviour comes entirely from its JaltaRioPopup XAML root.
''' </summary>
Public Class Ajuda_Calc_Juros_Autom

End Class

Imports JaltaRioControls
Imports S9_Telas.Lib

''' <summary>
''' Partial class for a JaltaRioPopup declared in XAML, with no members added.
''' </summary>
Public Class Ajuda_Varias_Contas_Receber

End Class

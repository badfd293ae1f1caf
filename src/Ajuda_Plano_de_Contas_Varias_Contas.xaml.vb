Imports JaltaRioControls
Imports S9_Telas.Lib

''' <summary>
''' Partial class for a JaltaRioPopup declared in XAML, with no members added.
''' </summary>
Public Class Ajuda_Plano_de_Contas_Varias_Contas

End Class

Imports System.Windows.Threading

''' <summary>
''' Declares no members; all behaviour comes from JaltaRioPopup and its XAML.
''' </summary>
Public Class Ajuda_Conferido_Expedicao
    Inherits JaltaRioControls.JaltaRioPopup
End Class

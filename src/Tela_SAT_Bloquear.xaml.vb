Imports JaltaRioControls
Imports System.Windows

''' <summary>
''' Base class must stay JaltaRioTela_Acoplavel to match the XAML root element.
''' </summary>
Public Class Tela_SAT_Bloquear
    Inherits JaltaRioTela_Acoplavel


End Class

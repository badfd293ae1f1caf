Imports System.Windows
Imports System.Windows.Controls
''' <summary>
''' Base type must match the XAML root element, JaltaRioPopup.
''' </summary>
Public Class Ajuda_Permissoes_Escritorio : Inherits JaltaRioControls.JaltaRioPopup
End Class

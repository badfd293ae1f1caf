Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Media.Animation
Imports JaltaRioControls

''' <summary>
''' The JaltaRioPopup base type comes from the XAML root element, not from here.
''' </summary>
Public Class Ajuda_Etiqueta_Padrao

End Class

Imports System.Windows.Controls.Primitives

''' <summary>
''' Credit-limit help popup; the text and size are set in its XAML.
''' </summary>
Public Class Ajuda_Limite_Credito_CliFor


End Class

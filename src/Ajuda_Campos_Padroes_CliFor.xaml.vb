Imports System.Windows.Controls.Primitives

''' <summary>
''' Default-fields help popup; all content and layout are declared in XAML.
''' </summary>
Public Class Ajuda_Campos_Padroes_CliFor

End Class

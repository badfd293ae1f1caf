Imports System.Windows.Controls.Primitives

''' <summary>
''' Popup explaining required-field checkboxes; text and images come from its XAML markup.
''' </summary>
Public Class Ajuda_Campos_Obrigatorios_CliFor


End Class

''' <summary>
''' Office notice checkboxes; all content and tab order live in XAML.
''' </summary>
Public Class UC_Avisos_Escritorio

End Class

''' <summary>
''' Help popup shown next to its help button: Fórmula do ICMS.
''' </summary>
Public Class Ajuda_ICMS_Formula
    Sub New()

        InitializeComponent()

    End Sub

End Class

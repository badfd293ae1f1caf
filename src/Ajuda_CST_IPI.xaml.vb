''' <summary>
''' Help popup shown next to its help button: CST do IPI.
''' </summary>
Public Class Ajuda_CST_IPI
    Sub New()

        InitializeComponent()

    End Sub

End Class

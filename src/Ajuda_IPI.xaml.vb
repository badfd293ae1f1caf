''' <summary>
''' Help popup shown next to its help button: IPI.
''' </summary>
Public Class Ajuda_IPI
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Fotos.
''' </summary>
Public Class Ajuda_Fotos
    Sub New()

        InitializeComponent()

    End Sub

End Class

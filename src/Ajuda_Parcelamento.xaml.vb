''' <summary>
''' Help popup shown next to its help button: Parcelamento.
''' </summary>
Public Class Ajuda_Parcelamento
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Data de competência.
''' </summary>
Public Class Ajuda_Data_Competencia
    Sub New()

        InitializeComponent()

    End Sub

End Class

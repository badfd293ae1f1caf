''' <summary>
''' Help popup shown next to its help button: Nova filial.
''' </summary>
Public Class UC_Ajuda_Nova_Filial
    Sub New()

        InitializeComponent()

    End Sub

End Class

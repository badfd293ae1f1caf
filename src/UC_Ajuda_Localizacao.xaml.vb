''' <summary>
''' Help popup shown next to its help button: Localização.
''' </summary>
Public Class UC_Ajuda_Localizacao
    Sub New()

        InitializeComponent()

    End Sub

End Class

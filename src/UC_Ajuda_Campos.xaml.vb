''' <summary>
''' Help popup shown next to its help button: Campos.
''' </summary>
Public Class UC_Ajuda_Campos
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Logotipos.
''' </summary>
Public Class Ajuda_Logotipos_Filial
    Sub New()

        InitializeComponent()

    End Sub

End Class

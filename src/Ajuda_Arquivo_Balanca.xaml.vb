''' <summary>
''' Help popup shown next to its help button: Arquivo para balança.
''' </summary>
Public Class Ajuda_Arquivo_Balanca
    Sub New()

        InitializeComponent()

    End Sub

End Class

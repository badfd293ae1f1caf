''' <summary>
''' Help popup shown next to its help button: Conta caderno.
''' </summary>
Public Class Ajuda_Conta_Caderno
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Plano de contas.
''' </summary>
Public Class Ajuda_Plano_Contas
    Sub New()

        InitializeComponent()

    End Sub

End Class

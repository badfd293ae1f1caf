''' <summary>
''' Help popup shown next to its help button: Insalubridade.
''' </summary>
Public Class Ajuda_Insalubridade_Funcionarios
    Sub New()

        InitializeComponent()

    End Sub

End Class

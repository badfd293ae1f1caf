''' <summary>
''' Help popup shown next to its help button: Redimensionar.
''' </summary>
Public Class Ajuda_Redimensionar_Funcionarios
    Sub New()

        InitializeComponent()

    End Sub

End Class

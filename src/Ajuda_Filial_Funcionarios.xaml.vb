''' <summary>
''' Help popup shown next to its help button: Filial.
''' </summary>
Public Class Ajuda_Filial_Funcionarios
    Sub New()

        InitializeComponent()

    End Sub

End Class

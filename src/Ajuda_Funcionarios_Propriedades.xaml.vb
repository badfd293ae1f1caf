''' <summary>
''' Help popup shown next to its help button: Propriedades.
''' </summary>
Public Class Ajuda_Funcionarios_Propriedades
    Sub New()

        InitializeComponent()

    End Sub

End Class

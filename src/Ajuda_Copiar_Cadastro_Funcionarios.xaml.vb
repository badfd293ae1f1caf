''' <summary>
''' Help popup shown next to its help button: Copiar cadastro.
''' </summary>
Public Class Ajuda_Copiar_Cadastro_Funcionarios
    Sub New()

        InitializeComponent()

    End Sub

End Class

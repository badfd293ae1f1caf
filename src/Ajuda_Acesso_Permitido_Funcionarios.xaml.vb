''' <summary>
''' Help popup shown next to its help button: Acesso permitido.
''' </summary>
Public Class Ajuda_Acesso_Permitido_Funcionarios
    Sub New()

        InitializeComponent()

    End Sub

End Class

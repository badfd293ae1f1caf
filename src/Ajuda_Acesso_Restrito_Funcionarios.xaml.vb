''' <summary>
''' Help popup shown next to its help button: Acesso restrito.
''' </summary>
Public Class Ajuda_Acesso_Restrito_Funcionarios
    Sub New()

        InitializeComponent()

    End Sub

End Class

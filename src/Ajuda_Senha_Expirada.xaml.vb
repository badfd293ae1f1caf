''' <summary>
''' Help popup shown next to its help button: Senha expirada.
''' </summary>
Public Class Ajuda_Senha_Expirada
    Sub New()

        InitializeComponent()

    End Sub

End Class

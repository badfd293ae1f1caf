''' <summary>
''' Help popup shown next to its help button: Estoque.
''' </summary>
Public Class Ajuda_Estoque_Busca_Simples_Templates
    Sub New()

        InitializeComponent()

    End Sub

End Class

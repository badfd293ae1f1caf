''' <summary>
''' Help popup shown next to its help button: Desconto do fornecedor.
''' </summary>
Public Class Ajuda_Desconto_Fornecedor
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Fornecedor.
''' </summary>
Public Class Ajuda_Fornecedor_Contas_Bancarias
    Sub New()

        InitializeComponent()

    End Sub

End Class

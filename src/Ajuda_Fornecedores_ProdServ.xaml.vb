''' <summary>
''' Help popup shown next to its help button: Fornecedores.
''' </summary>
Public Class Ajuda_Fornecedores_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

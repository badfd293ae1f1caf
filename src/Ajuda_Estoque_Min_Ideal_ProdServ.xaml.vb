''' <summary>
''' Help popup shown next to its help button: Estoque mínimo e ideal.
''' </summary>
Public Class Ajuda_Estoque_Min_Ideal_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

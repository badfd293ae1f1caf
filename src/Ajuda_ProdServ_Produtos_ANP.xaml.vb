''' <summary>
''' Help popup shown next to its help button: Produtos ANP.
''' </summary>
Public Class Ajuda_ProdServ_Produtos_ANP
    Sub New()

        InitializeComponent()

    End Sub

End Class

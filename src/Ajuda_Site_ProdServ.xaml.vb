''' <summary>
''' Help popup shown next to its help button: Site.
''' </summary>
Public Class Ajuda_Site_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

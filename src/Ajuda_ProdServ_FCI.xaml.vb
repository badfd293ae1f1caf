''' <summary>
''' Help popup shown next to its help button: FCI.
''' </summary>
Public Class Ajuda_ProdServ_FCI
    Sub New()

        InitializeComponent()

    End Sub

End Class

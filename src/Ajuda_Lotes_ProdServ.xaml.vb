''' <summary>
''' Help popup shown next to its help button: Lotes.
''' </summary>
Public Class Ajuda_Lotes_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Séries.
''' </summary>
Public Class Ajuda_Series_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

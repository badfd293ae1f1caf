''' <summary>
''' Help popup shown next to its help button: Grade.
''' </summary>
Public Class Ajuda_Grade_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

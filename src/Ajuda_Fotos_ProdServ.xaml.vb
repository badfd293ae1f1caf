''' <summary>
''' Help popup shown next to its help button: Fotos.
''' </summary>
Public Class Ajuda_Fotos_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Preço promocional.
''' </summary>
Public Class Ajuda_ProdServ_Promocional
    Sub New()

        InitializeComponent()

    End Sub

End Class

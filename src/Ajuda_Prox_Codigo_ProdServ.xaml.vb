''' <summary>
''' Help popup shown next to its help button: Próximo código.
''' </summary>
Public Class Ajuda_Prox_Codigo_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

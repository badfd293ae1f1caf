''' <summary>
''' Help popup shown next to its help button: Estoque inicial.
''' </summary>
Public Class Ajuda_Estoque_Inicial_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

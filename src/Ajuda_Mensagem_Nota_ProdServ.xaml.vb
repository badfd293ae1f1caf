''' <summary>
''' Help popup shown next to its help button: Mensagem na nota.
''' </summary>
Public Class Ajuda_Mensagem_Nota_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Fracionamento.
''' </summary>
Public Class Ajuda_Fracionamento_Produto
    Sub New()

        InitializeComponent()

    End Sub

End Class

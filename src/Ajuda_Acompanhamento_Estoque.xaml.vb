''' <summary>
''' Help popup shown next to its help button: Acompanhamento de estoque.
''' </summary>
Public Class Ajuda_Acompanhamento_Estoque
    Sub New()

        InitializeComponent()

    End Sub

End Class

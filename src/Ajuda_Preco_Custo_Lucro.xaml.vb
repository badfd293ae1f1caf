''' <summary>
''' Help popup shown next to its help button: Preço de custo e lucro.
''' </summary>
Public Class Ajuda_Preco_Custo_Lucro
    Sub New()

        InitializeComponent()

    End Sub

End Class

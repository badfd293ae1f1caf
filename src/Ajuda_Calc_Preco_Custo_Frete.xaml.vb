''' <summary>
''' Help popup shown next to its help button: Frete.
''' </summary>
Public Class Ajuda_Calc_Preco_Custo_Frete
    Sub New()

        InitializeComponent()

    End Sub

End Class

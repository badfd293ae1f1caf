''' <summary>
''' Help popup shown next to its help button: Cálculo simples do preço de venda.
''' </summary>
Public Class Ajuda_Calc_Preco_Venda_Simples
    Sub New()

        InitializeComponent()

    End Sub

End Class

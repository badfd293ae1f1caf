''' <summary>
''' Help popup shown next to its help button: Desconto.
''' </summary>
Public Class Ajuda_Desconto_Custodia_Desconto
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Cartão de crédito.
''' </summary>
Public Class Ajuda_Recebiveis_Cartao_Credito
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Plano de pagamento.
''' </summary>
Public Class Ajuda_Plano_Pagamento_Precos
    Sub New()

        InitializeComponent()

    End Sub

End Class

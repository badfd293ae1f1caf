''' <summary>
''' Help popup shown next to its help button: CIP.
''' </summary>
Public Class Ajuda_Informacoes_Boleto_Contas_Bancarias_CIP
    Sub New()

        InitializeComponent()

    End Sub

End Class

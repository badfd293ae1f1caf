''' <summary>
''' Help popup shown next to its help button: Filial.
''' </summary>
Public Class Ajuda_Informacoes_Boleto_Contas_Bancarias_Filial
    Sub New()

        InitializeComponent()

    End Sub

End Class

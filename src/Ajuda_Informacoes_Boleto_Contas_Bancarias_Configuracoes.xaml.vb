''' <summary>
''' Help popup shown next to its help button: Configurações do boleto.
''' </summary>
Public Class Ajuda_Informacoes_Boleto_Contas_Bancarias_Configuracoes
    Sub New()

        InitializeComponent()

    End Sub

End Class

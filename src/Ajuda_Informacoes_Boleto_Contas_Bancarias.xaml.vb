''' <summary>
''' Help popup shown next to its help button: Informações do boleto.
''' </summary>
Public Class Ajuda_Informacoes_Boleto_Contas_Bancarias
    Sub New()

        InitializeComponent()

    End Sub

End Class

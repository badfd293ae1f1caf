''' <summary>
''' Help popup shown next to its help button: Agência.
''' </summary>
Public Class Ajuda_Agencia_Contas_Bancarias
    Sub New()

        InitializeComponent()

    End Sub

End Class

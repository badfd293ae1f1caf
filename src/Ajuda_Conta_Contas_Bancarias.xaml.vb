''' <summary>
''' Help popup shown next to its help button: Conta.
''' </summary>
Public Class Ajuda_Conta_Contas_Bancarias
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Restringir funcionários.
''' </summary>
Public Class Ajuda_Restringir_Funcionarios_Contas_Bancarias
    Sub New()

        InitializeComponent()

    End Sub

End Class

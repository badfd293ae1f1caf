''' <summary>
''' Help popup shown next to its help button: Caixas padrão.
''' </summary>
Public Class Ajuda_Funcionarios_Caixas_Padrao
    Sub New()

        InitializeComponent()

    End Sub

End Class

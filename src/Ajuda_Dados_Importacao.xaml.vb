''' <summary>
''' Help popup shown next to its help button: Dados de importação.
''' </summary>
Public Class Ajuda_Dados_Importacao
    Sub New()

        InitializeComponent()

    End Sub

End Class

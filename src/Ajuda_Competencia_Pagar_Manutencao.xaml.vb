''' <summary>
''' Help popup shown next to its help button: Data de competência.
''' </summary>
Public Class Ajuda_Competencia_Pagar_Manutencao
    Sub New()

        InitializeComponent()

    End Sub

End Class

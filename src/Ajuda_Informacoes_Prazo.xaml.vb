''' <summary>
''' Help popup shown next to its help button: Prazo.
''' </summary>
Public Class Ajuda_Informacoes_Prazo
    Sub New()

        InitializeComponent()

    End Sub

End Class

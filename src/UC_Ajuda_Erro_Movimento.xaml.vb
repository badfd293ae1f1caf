''' <summary>
''' Help popup shown next to its help button: Erro no movimento.
''' </summary>
Public Class UC_Ajuda_Erro_Movimento
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Gerar código automaticamente.
''' </summary>
Public Class Ajuda_Gerar_Cod_Automaticamente
    Sub New()

        InitializeComponent()

    End Sub

End Class

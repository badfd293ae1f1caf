''' <summary>
''' Help popup shown next to its help button: Cotações.
''' </summary>
Public Class Ajuda_Cotacoes
    Sub New()

        InitializeComponent()

    End Sub

End Class

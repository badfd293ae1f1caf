''' <summary>
''' Help popup shown next to its help button: Recebidos por vendedor.
''' </summary>
Public Class Ajuda_Receber_Recebidos_Vendedor
    Sub New()

        InitializeComponent()

    End Sub

End Class

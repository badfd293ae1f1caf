''' <summary>
''' Help popup shown next to its help button: Substituições.
''' </summary>
Public Class Ajuda_Substituicoes_Envio_Email_Cartas
    Sub New()

        InitializeComponent()

    End Sub

End Class

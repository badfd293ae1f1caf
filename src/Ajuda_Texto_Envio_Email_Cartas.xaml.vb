''' <summary>
''' Help popup shown next to its help button: Texto.
''' </summary>
Public Class Ajuda_Texto_Envio_Email_Cartas
    Sub New()

        InitializeComponent()

    End Sub

End Class

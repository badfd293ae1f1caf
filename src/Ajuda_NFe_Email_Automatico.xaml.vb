''' <summary>
''' Help popup shown next to its help button: E-mail automático.
''' </summary>
Public Class Ajuda_NFe_Email_Automatico
    Sub New()

        InitializeComponent()

    End Sub

End Class

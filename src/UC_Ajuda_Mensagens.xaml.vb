''' <summary>
''' Help popup shown next to its help button: Mensagens.
''' </summary>
Public Class UC_Ajuda_Mensagens
    Sub New()

        InitializeComponent()

    End Sub

End Class

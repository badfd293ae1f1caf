''' <summary>
''' Help popup shown next to its help button: Token.
''' </summary>
Public Class Ajuda_UC_NFCe_Tokens
    Sub New()

        InitializeComponent()

    End Sub

End Class

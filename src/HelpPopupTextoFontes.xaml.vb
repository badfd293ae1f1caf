''' <summary>
''' Help popup shown next to its help button: Texto e fontes.
''' </summary>
Public Class HelpPopupTextoFontes
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: ICMS.
''' </summary>
Public Class Ajuda_ICMS_Normal
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: ICMS substituição.
''' </summary>
Public Class Ajuda_ICMS_Subst
    Sub New()

        InitializeComponent()

    End Sub

End Class

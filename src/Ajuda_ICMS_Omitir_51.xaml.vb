''' <summary>
''' Help popup shown next to its help button: Omitir campos opcionais do CST 51.
''' </summary>
Public Class Ajuda_ICMS_Omitir_51
    Sub New()

        InitializeComponent()

    End Sub

End Class

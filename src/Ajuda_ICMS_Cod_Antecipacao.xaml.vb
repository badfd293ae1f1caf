''' <summary>
''' Help popup shown next to its help button: Código de antecipação.
''' </summary>
Public Class Ajuda_ICMS_Cod_Antecipacao
    Sub New()

        InitializeComponent()

    End Sub

End Class

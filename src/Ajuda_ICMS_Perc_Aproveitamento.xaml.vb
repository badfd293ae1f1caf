''' <summary>
''' Help popup shown next to its help button: Percentual de aproveitamento.
''' </summary>
Public Class Ajuda_ICMS_Perc_Aproveitamento
    Sub New()

        InitializeComponent()

    End Sub

End Class

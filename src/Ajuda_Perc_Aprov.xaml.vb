''' <summary>
''' Help popup shown next to its help button: Percentual de aproveitamento.
''' </summary>
Public Class Ajuda_Perc_Aprov
    Sub New()

        InitializeComponent()

    End Sub

End Class

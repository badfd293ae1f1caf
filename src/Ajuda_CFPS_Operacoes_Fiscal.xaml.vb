''' <summary>
''' Help popup shown next to its help button: CFPS.
''' </summary>
Public Class Ajuda_CFPS_Operacoes_Fiscal
    Sub New()

        InitializeComponent()

    End Sub

End Class

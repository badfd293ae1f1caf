''' <summary>
''' Help popup shown next to its help button: Distribuição.
''' </summary>
Public Class Ajuda_Rel_Distribuicao
    Sub New()

        InitializeComponent()

    End Sub

End Class

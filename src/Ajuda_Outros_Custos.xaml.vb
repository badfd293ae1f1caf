''' <summary>
''' Help popup shown next to its help button: Outros custos.
''' </summary>
Public Class Ajuda_Outros_Custos
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Apenas cheques.
''' </summary>
Public Class Ajuda_Desconto_Custodia_Apenas_Cheques
    Sub New()

        InitializeComponent()

    End Sub

End Class

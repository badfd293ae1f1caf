''' <summary>
''' Help popup shown next to its help button: Vendido por peso.
''' </summary>
Public Class Ajuda_Vendido_Por_Peso
    Sub New()

        InitializeComponent()

    End Sub

End Class

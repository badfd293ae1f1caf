''' <summary>
''' Help popup shown next to its help button: Tipo de recebimento por vendedor.
''' </summary>
Public Class Ajuda_Rel_Tipo_Recebimento_Vendedor
    Sub New()

        InitializeComponent()

    End Sub

End Class

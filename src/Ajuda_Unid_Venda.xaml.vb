''' <summary>
''' Help popup shown next to its help button: Unidade de venda.
''' </summary>
Public Class Ajuda_Unid_Venda
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Filial.
''' </summary>
Public Class Ajuda_Rel_Vendas_Por_Cliente_Filial
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Medicamentos.
''' </summary>
Public Class Ajuda_Medicamentos_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

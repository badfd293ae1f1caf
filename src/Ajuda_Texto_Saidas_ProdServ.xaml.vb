''' <summary>
''' Help popup shown next to its help button: Texto nas saídas.
''' </summary>
Public Class Ajuda_Texto_Saidas_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

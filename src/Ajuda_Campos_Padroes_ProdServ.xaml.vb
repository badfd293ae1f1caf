''' <summary>
''' Help popup shown next to its help button: Campos padrões.
''' </summary>
Public Class Ajuda_Campos_Padroes_ProdServ
    Sub New()

        InitializeComponent()

    End Sub

End Class

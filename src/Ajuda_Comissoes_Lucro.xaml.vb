''' <summary>
''' Help popup shown next to its help button: Comissões por lucro.
''' </summary>
Public Class Ajuda_Comissoes_Lucro
    Sub New()

        InitializeComponent()

    End Sub

End Class

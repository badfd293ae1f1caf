''' <summary>
''' Help popup shown next to its help button: Permissões.
''' </summary>
Public Class Ajuda_Permissoes_NFe
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Opções de retirada.
''' </summary>
Public Class Ajuda_Opcoes_Retirada
    Sub New()

        InitializeComponent()

    End Sub

End Class

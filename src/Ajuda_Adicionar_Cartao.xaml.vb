''' <summary>
''' Help popup shown next to its help button: Adicionar cartão.
''' </summary>
Public Class Ajuda_Adicionar_Cartao
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Verificar estoque ideal.
''' </summary>
Public Class Ajuda_Verifica_Estoque_Ideal
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Descrição.
''' </summary>
Public Class Ajuda_Descricao_Aba_Entrega
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Gerar conta paga.
''' </summary>
Public Class Tela_Ajuda_Gerar_Conta_Paga
    Sub New()

        InitializeComponent()

    End Sub

End Class

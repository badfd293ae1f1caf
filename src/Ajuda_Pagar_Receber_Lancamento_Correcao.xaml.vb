''' <summary>
''' Help popup shown next to its help button: Corrigir dados.
''' </summary>
Public Class Ajuda_Pagar_Receber_Lancamento_Correcao
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Enviar observações na nota.
''' </summary>
Public Class Ajuda_Enviar_Observacoes_Nota
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Observações.
''' </summary>
Public Class Ajuda_Observacoes_Op_Saida
    Sub New()

        InitializeComponent()

    End Sub

End Class

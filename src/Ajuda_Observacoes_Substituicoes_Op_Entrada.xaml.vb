''' <summary>
''' Help popup shown next to its help button: Substituições.
''' </summary>
Public Class Ajuda_Observacoes_Substituicoes_Op_Entrada
    Sub New()

        InitializeComponent()

    End Sub

End Class

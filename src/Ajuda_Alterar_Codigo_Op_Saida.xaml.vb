''' <summary>
''' Help popup shown next to its help button: Alterar código da operação de saída.
''' </summary>
Public Class Ajuda_Alterar_Codigo_Op_Saida
    Sub New()

        InitializeComponent()

    End Sub

End Class

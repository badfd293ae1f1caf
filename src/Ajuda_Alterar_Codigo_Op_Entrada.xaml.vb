''' <summary>
''' Help popup shown next to its help button: Alterar código da operação de entrada.
''' </summary>
Public Class Ajuda_Alterar_Codigo_Op_Entrada
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Confirmar entrada.
''' </summary>
Public Class Ajuda_Confirmar_Entrada_Op_Entrada
    Sub New()

        InitializeComponent()

    End Sub

End Class

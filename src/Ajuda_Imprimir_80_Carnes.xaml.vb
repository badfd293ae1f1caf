''' <summary>
''' Help popup shown next to its help button: Imprimir carnês.
''' </summary>
Public Class Ajuda_Imprimir_80_Carnes
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Simulador.
''' </summary>
Public Class Ajuda_Simulador
    Sub New()

        InitializeComponent()

    End Sub

End Class

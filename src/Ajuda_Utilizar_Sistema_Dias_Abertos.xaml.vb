''' <summary>
''' Help popup shown next to its help button: Dias abertos.
''' </summary>
Public Class Ajuda_Utilizar_Sistema_Dias_Abertos
    Sub New()

        InitializeComponent()

    End Sub

End Class

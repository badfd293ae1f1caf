''' <summary>
''' Help popup shown next to its help button: Série da nota SCAN.
''' </summary>
Public Class Ajuda_Serie_Nota_Scan_Op_Entrada
    Sub New()

        InitializeComponent()

    End Sub

End Class

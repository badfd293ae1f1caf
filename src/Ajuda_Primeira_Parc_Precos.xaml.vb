''' <summary>
''' Help popup shown next to its help button: Primeira parcela.
''' </summary>
Public Class Ajuda_Primeira_Parc_Precos
    Sub New()

        InitializeComponent()

    End Sub

End Class

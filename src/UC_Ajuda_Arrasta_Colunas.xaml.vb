''' <summary>
''' Help popup shown next to its help button: Colunas.
''' </summary>
Public Class UC_Ajuda_Arrasta_Colunas
    Sub New()

        InitializeComponent()

    End Sub

End Class

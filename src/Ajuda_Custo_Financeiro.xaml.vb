''' <summary>
''' Help popup shown next to its help button: Custo financeiro.
''' </summary>
Public Class Ajuda_Custo_Financeiro
    Sub New()

        InitializeComponent()

    End Sub

End Class

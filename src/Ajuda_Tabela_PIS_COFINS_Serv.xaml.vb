''' <summary>
''' Help popup shown next to its help button: Tabela do PIS e da COFINS.
''' </summary>
Public Class Ajuda_Tabela_PIS_COFINS_Serv
    Sub New()

        InitializeComponent()

    End Sub

End Class

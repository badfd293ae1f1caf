''' <summary>
''' Help popup shown next to its help button: Atualizações.
''' </summary>
Public Class Ajuda_Atualizacoes
    Sub New()

        InitializeComponent()

    End Sub

End Class

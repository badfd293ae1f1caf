''' <summary>
''' Help popup shown next to its help button: Operações fiscais.
''' </summary>
Public Class Ajuda_Operacoes_Fiscais
    Sub New()

        InitializeComponent()

    End Sub

End Class

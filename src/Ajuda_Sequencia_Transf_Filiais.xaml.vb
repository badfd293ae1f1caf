''' <summary>
''' Help popup shown next to its help button: Sequência.
''' </summary>
Public Class Ajuda_Sequencia_Transf_Filiais
    Sub New()

        InitializeComponent()

    End Sub

End Class

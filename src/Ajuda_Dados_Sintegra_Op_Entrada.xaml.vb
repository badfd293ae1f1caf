''' <summary>
''' Help popup shown next to its help button: Dados do Sintegra.
''' </summary>
Public Class Ajuda_Dados_Sintegra_Op_Entrada
    Sub New()

        InitializeComponent()

    End Sub

End Class

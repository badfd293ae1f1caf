''' <summary>
''' Help popup shown next to its help button: Informações da saída.
''' </summary>
Public Class Ajuda_Inf_Saidas_Contas_Rec
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Mês de aniversário.
''' </summary>
Public Class Ajuda_Mes_Aniversario_MalaDireta_Email
    Sub New()

        InitializeComponent()

    End Sub

End Class

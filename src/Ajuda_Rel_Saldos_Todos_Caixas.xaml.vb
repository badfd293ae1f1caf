''' <summary>
''' Help popup shown next to its help button: Saldos de todos os caixas.
''' </summary>
Public Class Ajuda_Rel_Saldos_Todos_Caixas
    Sub New()

        InitializeComponent()

    End Sub

End Class

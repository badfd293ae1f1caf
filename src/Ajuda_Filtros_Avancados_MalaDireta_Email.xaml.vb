''' <summary>
''' Help popup shown next to its help button: Filtros avançados.
''' </summary>
Public Class Ajuda_Filtros_Avancados_MalaDireta_Email
    Sub New()

        InitializeComponent()

    End Sub

End Class

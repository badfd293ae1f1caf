''' <summary>
''' Help popup shown next to its help button: Filtros básicos.
''' </summary>
Public Class Ajuda_Filtros_Basicos_MalaDireta_Email
    Sub New()

        InitializeComponent()

    End Sub

End Class

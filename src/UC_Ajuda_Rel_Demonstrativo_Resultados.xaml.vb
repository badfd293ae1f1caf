''' <summary>
''' Help popup shown next to its help button: Demonstrativo de resultados.
''' </summary>
Public Class UC_Ajuda_Rel_Demonstrativo_Resultados
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Filial.
''' </summary>
Public Class UC_Ajuda_Rel_Demonstrativo_Resultados_Filial
    Sub New()

        InitializeComponent()

    End Sub

End Class

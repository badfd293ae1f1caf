''' <summary>
''' Help popup shown next to its help button: Tabelas.
''' </summary>
Public Class UC_Ajuda_Rel_Demonstrativo_Resultados_Tabelas
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Feriados.
''' </summary>
Public Class Ajuda_Feriados_Filial
    Sub New()

        InitializeComponent()

    End Sub

End Class

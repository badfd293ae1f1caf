''' <summary>
''' Help popup shown next to its help button: Cabeçalho.
''' </summary>
Public Class UC_Ajuda_Cab_2
    Sub New()

        InitializeComponent()

    End Sub

End Class

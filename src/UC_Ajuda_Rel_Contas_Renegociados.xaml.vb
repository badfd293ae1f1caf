''' <summary>
''' Help popup shown next to its help button: Somente renegociados.
''' </summary>
Public Class UC_Ajuda_Rel_Contas_Renegociados
    Sub New()

        InitializeComponent()

    End Sub

End Class

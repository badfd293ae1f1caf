''' <summary>
''' Help popup shown next to its help button: Datas.
''' </summary>
Public Class UC_Ajuda_Rel_Contas_Datas
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Faturas e cheques.
''' </summary>
Public Class Ajuda_Faturas_Cheques_Info
    Sub New()

        InitializeComponent()

    End Sub

End Class

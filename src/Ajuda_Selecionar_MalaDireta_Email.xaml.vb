''' <summary>
''' Help popup shown next to its help button: Selecionar.
''' </summary>
Public Class Ajuda_Selecionar_MalaDireta_Email
    Sub New()

        InitializeComponent()

    End Sub

End Class

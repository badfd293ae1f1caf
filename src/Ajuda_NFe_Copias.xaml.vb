''' <summary>
''' Help popup shown next to its help button: Cópias.
''' </summary>
Public Class Ajuda_NFe_Copias
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Mostrar campos.
''' </summary>
Public Class Ajuda_Mostrar_Campos
    Sub New()

        InitializeComponent()

    End Sub

End Class

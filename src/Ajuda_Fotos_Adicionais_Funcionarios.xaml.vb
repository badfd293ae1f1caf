''' <summary>
''' Help popup shown next to its help button: Fotos adicionais.
''' </summary>
Public Class Ajuda_Fotos_Adicionais_Funcionarios
    Sub New()

        InitializeComponent()

    End Sub

End Class

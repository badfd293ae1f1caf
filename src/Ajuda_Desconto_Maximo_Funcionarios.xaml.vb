''' <summary>
''' Help popup shown next to its help button: Desconto máximo.
''' </summary>
Public Class Ajuda_Desconto_Maximo_Funcionarios
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup for installments that employee advances create.
''' </summary>
Public Class Ajuda_Vales_Funcionarios
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class

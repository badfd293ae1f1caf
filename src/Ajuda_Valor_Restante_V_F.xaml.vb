''' <summary>
''' Help popup for the account description used on generated installments.
''' </summary>
Public Class Ajuda_Valor_Restante_V_F
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class

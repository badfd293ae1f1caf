''' <summary>
''' Help popup shown next to its help button: Pedidos a fornecedores.
''' </summary>
Public Class Ajuda_Rel_Pedido_Forn
    Sub New()

        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Help popup shown next to its help button: Gravar preço de venda.
''' </summary>
Public Class Ajuda_Gravar_Preco_Venda_Op_Entrada
    Sub New()

        InitializeComponent()

    End Sub

End Class

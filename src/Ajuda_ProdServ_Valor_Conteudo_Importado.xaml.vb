''' <summary>
''' Help popup shown next to its help button: Conteúdo importado.
''' </summary>
Public Class Ajuda_ProdServ_Valor_Conteudo_Importado
    Sub New()

        InitializeComponent()

    End Sub

End Class

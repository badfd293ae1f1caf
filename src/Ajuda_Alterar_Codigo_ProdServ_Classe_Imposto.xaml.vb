''' <summary>
''' Help popup shown next to its help button: Alterar código da classe de imposto.
''' </summary>
Public Class Ajuda_Alterar_Codigo_ProdServ_Classe_Imposto
    Sub New()

        InitializeComponent()

    End Sub

End Class

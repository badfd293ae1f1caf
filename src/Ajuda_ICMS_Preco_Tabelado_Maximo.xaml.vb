''' <summary>
''' Help popup shown next to its help button: Preço tabelado ou máximo.
''' </summary>
Public Class Ajuda_ICMS_Preco_Tabelado_Maximo
    Sub New()

        InitializeComponent()

    End Sub

End Class

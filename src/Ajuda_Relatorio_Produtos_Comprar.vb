''' <summary>
''' Help popup for this report; the class adds no members beyond its XAML.
''' </summary>
Public Class Ajuda_Relatorio_Produtos_Comprar
    ''' <summary>
    ''' Classe da tela de ajuda do relatorio de produtos a comprar
    ''' </summary> 
End Class

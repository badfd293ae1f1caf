''' <summary>
''' Help popup for ideal stock; the class adds no members beyond its XAML.
''' </summary>
Public Class Ajuda_Estoque_Ideal

    ''' <summary>
    ''' Classe da tela de ajuda para o controle de estoque ideal
    ''' </summary> 

End Class

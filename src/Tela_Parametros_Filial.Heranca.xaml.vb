Partial Public Class Tela_Parametros_Filial
    Implements ITela_Edicao_Local

End Class

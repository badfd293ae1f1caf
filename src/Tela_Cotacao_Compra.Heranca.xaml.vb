Partial Public Class Tela_Cotacao_Compra : Implements ITela_Edicao_Local

End Class

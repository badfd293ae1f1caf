Partial Public Class Tela_Movimento_Encomendas

End Class

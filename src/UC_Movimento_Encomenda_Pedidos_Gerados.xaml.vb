Partial Public Class UC_Movimento_Encomenda_Pedidos_Gerados


End Class

Partial Public Class UC_Encomenda_Pedido_Compra_Pedidos_Gerados


End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UC_Encomenda_Pedido_Compra_Pedidos_Gerados
    Inherits System.Windows.Controls.UserControl

End Class

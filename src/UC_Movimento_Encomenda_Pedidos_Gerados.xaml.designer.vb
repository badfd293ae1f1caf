<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UC_Movimento_Encomenda_Pedidos_Gerados
    Inherits System.Windows.Controls.UserControl

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UC_Cotacao_Compra_Gerar_Pedido
    Inherits System.Windows.Controls.UserControl

End Class

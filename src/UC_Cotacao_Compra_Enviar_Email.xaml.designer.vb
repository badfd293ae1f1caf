<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UC_Cotacao_Compra_Enviar_Email
    Inherits System.Windows.Controls.UserControl

End Class

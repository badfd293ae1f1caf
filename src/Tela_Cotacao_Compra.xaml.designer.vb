<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Tela_Cotacao_Compra
    Inherits System.Windows.Controls.UserControl

End Class

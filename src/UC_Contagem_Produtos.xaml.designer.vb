<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_Contagem_Produtos
    Inherits System.Windows.Controls.UserControl

End Class

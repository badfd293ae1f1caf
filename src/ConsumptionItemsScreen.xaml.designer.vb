<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ConsumptionItemsScreen
    Inherits System.Windows.Controls.UserControl

End Class

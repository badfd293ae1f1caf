<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_Contagem_Teclado
    Inherits System.Windows.Controls.UserControl

End Class

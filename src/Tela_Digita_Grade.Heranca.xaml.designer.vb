<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Tela_Digita_Grade
    Inherits System.Windows.Controls.UserControl

End Class

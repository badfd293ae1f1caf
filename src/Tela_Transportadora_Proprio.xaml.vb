Imports S9_Classes
Partial Public Class UC_Tela_Transporte_Proprio
    Inherits System.Windows.Controls.UserControl

End Class

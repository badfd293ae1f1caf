Imports S9_Classes

Partial Public Class UC_Funcionarios_Seguranca
    Inherits System.Windows.Controls.UserControl

End Class

Imports LanteDor.DirtyChecker
Imports S9_Classes
Partial Public Class UC_Funcionarios_Permissoes_Nova_Versao
    Inherits System.Windows.Controls.UserControl


End Class

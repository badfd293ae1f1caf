' Declares a WPF user control with no members, so it keeps UserControl's default behavior.
Imports System.Windows.Controls

Public Class UC_Rel_Inventario_Geral : Inherits UserControl

End Class

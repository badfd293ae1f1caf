' Stand-in for Xceed.Wpf.Toolkit.DataGridColumnHeader (Xceed WPF Toolkit): the header of a grid column, the type that
' header styles (HeaderContainerStyle) are written for.
Public Class DataGridColumnHeader
    Inherits System.Windows.Controls.Primitives.DataGridColumnHeader

End Class

Imports System.Windows.Controls.Primitives

''' <summary>The header of a grid column, for styles that name it.</summary>
Public Class JaltaRioDataGridColumnHeader
    Inherits DataGridColumnHeader

End Class

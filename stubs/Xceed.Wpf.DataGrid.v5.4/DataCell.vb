' Stand-in for Xceed.Wpf.DataGrid.DataCell (Xceed DataGrid for WPF): the content of one cell of a Column; its Content
' is the row's value of the column's field, shown through the column's template or formatted as text.
Public Class DataCell
    Inherits ContentControl

    Public Sub New(Coluna As Column)
        ParentColumn = Coluna
        Focusable = False
        IsTabStop = False
    End Sub

    Public ReadOnly Property ParentColumn As Column

End Class

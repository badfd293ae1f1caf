' Stand-in for Xceed.Wpf.DataGrid.DataRow (Xceed DataGrid for WPF): the row that shows one item of the grid; its
' DataContext is the item.
Public Class DataRow
    Inherits Row

End Class

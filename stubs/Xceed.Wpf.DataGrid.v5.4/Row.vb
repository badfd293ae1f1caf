' Stand-in for Xceed.Wpf.DataGrid.Row (Xceed DataGrid for WPF): the container of one row of a DataGridControl.
Public MustInherit Class Row
    Inherits DataGridRow

End Class

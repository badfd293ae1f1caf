' Stand-in for Xceed.Wpf.DataGrid.CellEditorBinding (Xceed DataGrid for WPF): inside a CellEditor's EditTemplate, binds
' the editor two-way to the value of the cell being edited.
Public Class CellEditorBinding
    Inherits Binding

    Public Sub New()
        MyBase.New("Content")
        RelativeSource = New RelativeSource(RelativeSourceMode.FindAncestor, GetType(DataCell), 1)
        Mode = BindingMode.TwoWay
        UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
    End Sub

End Class

' Stand-in for Xceed.Wpf.DataGrid.UnboundColumn (Xceed DataGrid for WPF): a column whose cells show their
' CellContentTemplate without reading a field of the row (FieldName only names the column).
Public Class UnboundColumn
    Inherits Column

    Protected Overrides Function Ligacao_Campo(Edicao As Boolean) As BindingBase
        Return Nothing
    End Function

End Class

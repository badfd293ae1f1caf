' Stand-in for Xceed.Wpf.DataGrid.ColumnBase (Xceed DataGrid for WPF): what every column of the grid has, its header
' Title, whether it is ReadOnly and whether it is Visible.
Public MustInherit Class ColumnBase
    Inherits DataGridColumn

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(Object), GetType(ColumnBase), New PropertyMetadata(Nothing, AddressOf Title_Alterado))
    Public Shared ReadOnly ReadOnlyProperty As DependencyProperty = DependencyProperty.Register("ReadOnly", GetType(Boolean), GetType(ColumnBase), New PropertyMetadata(False, AddressOf ReadOnly_Alterado))

    Public Property Title As Object
        Get
            Return GetValue(TitleProperty)
        End Get
        Set(value As Object)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Property [ReadOnly] As Boolean
        Get
            Return CType(GetValue(ReadOnlyProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ReadOnlyProperty, value)
        End Set
    End Property

    ''' <summary>Whether the column shows (its Visibility).</summary>
    Public Property Visible As Boolean
        Get
            Return Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
        End Set
    End Property

    Private Shared Sub Title_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ColumnBase).Header = e.NewValue
    End Sub

    Private Shared Sub ReadOnly_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ColumnBase).IsReadOnly = CBool(e.NewValue)
    End Sub

End Class

' Stand-in for Xceed.Wpf.DataGrid.DataGridControl (Xceed DataGrid for WPF): a grid that shows the rows of its
' ItemsSource in the columns it is given (Column, UnboundColumn ...), holds each row in a DataRow, and raises
' SelectionChanged with a DataGridSelectionChangedEventArgs.
Public Class DataGridControl
    Inherits System.Windows.Controls.DataGrid

    ''' <summary>When False only the columns written for the grid are shown (the WPF grid's AutoGenerateColumns).</summary>
    Public Shared ReadOnly AutoCreateColumnsProperty As DependencyProperty = DependencyProperty.Register("AutoCreateColumns", GetType(Boolean), GetType(DataGridControl), New PropertyMetadata(True, AddressOf AutoCreateColumns_Alterado))

    Public Property AutoCreateColumns As Boolean
        Get
            Return CType(GetValue(AutoCreateColumnsProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AutoCreateColumnsProperty, value)
        End Set
    End Property

    Private Shared Sub AutoCreateColumns_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, DataGridControl).AutoGenerateColumns = CBool(e.NewValue)
    End Sub

    ''' <summary>Raised when rows are selected or unselected.</summary>
    Public Shadows Event SelectionChanged As EventHandler(Of DataGridSelectionChangedEventArgs)

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        RaiseEvent SelectionChanged(Me, New DataGridSelectionChangedEventArgs(e.RemovedItems, e.AddedItems))
    End Sub

    ''' <summary>Each item is shown in a DataRow, so a cell's content finds its row as a Row/DataRow.</summary>
    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New DataRow()
    End Function

End Class

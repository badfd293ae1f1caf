''' <summary>
''' A grid on the Xceed grid (DataGridControl): screens give it Xceed columns and handle its SelectionChanged, and like
''' JaltaRioDataGrid it raises Alterou_Ordenacao after the user sorts it by a column.
''' </summary>
Public Class XceedDataGrid
    Inherits Xceed.Wpf.DataGrid.DataGridControl

    Public Shared ReadOnly Alterou_OrdenacaoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("Alterou_Ordenacao", RoutingStrategy.Bubble, GetType(JaltaRioDataGrid.Alterou_OrdenacaoEventHandler), GetType(XceedDataGrid))

    ''' <summary>Raised after the user sorted the grid by a column: the column and the member it sorts by.</summary>
    Public Custom Event Alterou_Ordenacao As JaltaRioDataGrid.Alterou_OrdenacaoEventHandler
        AddHandler(value As JaltaRioDataGrid.Alterou_OrdenacaoEventHandler)
            [AddHandler](Alterou_OrdenacaoEvent, value)
        End AddHandler
        RemoveHandler(value As JaltaRioDataGrid.Alterou_OrdenacaoEventHandler)
            [RemoveHandler](Alterou_OrdenacaoEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As Alterou_OrdenacaoEventArgs)
            [RaiseEvent](e)
        End RaiseEvent
    End Event

    Protected Overrides Sub OnSorting(eventArgs As DataGridSortingEventArgs)
        MyBase.OnSorting(eventArgs)
        [RaiseEvent](New Alterou_OrdenacaoEventArgs(Alterou_OrdenacaoEvent, Me, eventArgs.Column, eventArgs.Column.SortMemberPath))
    End Sub

End Class

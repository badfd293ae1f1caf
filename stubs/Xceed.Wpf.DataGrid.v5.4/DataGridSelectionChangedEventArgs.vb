' Stand-in for Xceed.Wpf.DataGrid.DataGridSelectionChangedEventArgs (Xceed DataGrid for WPF): the rows that left and
' joined the selection of a DataGridControl.
Public Class DataGridSelectionChangedEventArgs
    Inherits EventArgs

    Public Sub New(Removidos As IList, Adicionados As IList)
        RemovedItems = Removidos
        AddedItems = Adicionados
    End Sub

    Public ReadOnly Property RemovedItems As IList

    Public ReadOnly Property AddedItems As IList

End Class

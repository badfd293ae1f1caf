Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Builds observable collections and adds or removes several items at once.
''' </summary>
Public Module Observable

    <Extension()>
    Public Function ToObservableCollection(Of T)(Lista As IEnumerable(Of T)) As ObservableCollection(Of T)
        If Lista Is Nothing Then Return New ObservableCollection(Of T)
        Return New ObservableCollection(Of T)(Lista)
    End Function

    ''' <summary>
    ''' For untyped lists (e.g. SelectedItems): every item as a T.
    ''' </summary>
    <Extension()>
    Public Function ToObservableCollection(Of T)(Lista As IEnumerable) As ObservableCollection(Of T)
        If Lista Is Nothing Then Return New ObservableCollection(Of T)
        Return New ObservableCollection(Of T)(Lista.Cast(Of T)())
    End Function

    <Extension()>
    Public Sub AddRange(Of T)(Colecao As ICollection(Of T), Itens As IEnumerable)
        If Colecao Is Nothing OrElse Itens Is Nothing Then Exit Sub
        ' A copy first, so a collection can be added from a view of itself.
        For Each Item In Itens.Cast(Of Object)().ToList()
            Colecao.Add(CType(Item, T))
        Next
    End Sub

    ''' <summary>For lists whose item type is not known here.</summary>
    Public Sub AddRange(Colecao As Object, Itens As IEnumerable)
        If Colecao Is Nothing OrElse Itens Is Nothing Then Exit Sub
        For Each Item In Itens.Cast(Of Object)().ToList()
            Colecao.Add(Item)
        Next
    End Sub

    <Extension()>
    Public Sub RemoveRange(Of T)(Colecao As ICollection(Of T), Itens As IEnumerable)
        If Colecao Is Nothing OrElse Itens Is Nothing Then Exit Sub
        For Each Item In Itens.Cast(Of Object)().ToList()
            Colecao.Remove(CType(Item, T))
        Next
    End Sub

    Public Sub RemoveRange(Colecao As Object, Itens As IEnumerable)
        If Colecao Is Nothing OrElse Itens Is Nothing Then Exit Sub
        For Each Item In Itens.Cast(Of Object)().ToList()
            Colecao.Remove(Item)
        Next
    End Sub

End Module

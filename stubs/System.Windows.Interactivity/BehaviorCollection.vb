Imports System.Collections.Specialized

' Stand-in for System.Windows.Interactivity.BehaviorCollection (the Blend behaviours library): the behaviours of one
' element; each behaviour added is attached to that element, and detached when removed.
Public NotInheritable Class BehaviorCollection
    Inherits FreezableCollection(Of Behavior)

    Public Sub New()
        AddHandler DirectCast(Me, INotifyCollectionChanged).CollectionChanged, AddressOf Colecao_Alterada
    End Sub

    Public ReadOnly Property AssociatedObject As DependencyObject

    Friend Sub Attach(Elemento As DependencyObject)
        _AssociatedObject = Elemento
        For Each Membro As Behavior In Me
            Membro.Attach(Elemento)
        Next
    End Sub

    Private Sub Colecao_Alterada(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.OldItems IsNot Nothing Then
            For Each Item As Behavior In e.OldItems
                Item.Detach()
            Next
        End If
        If e.NewItems IsNot Nothing AndAlso AssociatedObject IsNot Nothing Then
            For Each Item As Behavior In e.NewItems
                Item.Attach(AssociatedObject)
            Next
        End If
    End Sub

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New BehaviorCollection()
    End Function

End Class

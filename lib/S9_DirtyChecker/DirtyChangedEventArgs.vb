''' <summary>New state of a DirtyChecker: Dirty is True while the watched fields hold unsaved changes.</summary>
Public Class DirtyChangedEventArgs
    Inherits EventArgs

    Public Sub New(Dirty As Boolean)
        Me.Dirty = Dirty
    End Sub

    Public ReadOnly Property Dirty As Boolean
End Class

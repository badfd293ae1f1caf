' Stand-in for System.Windows.Interactivity.Behavior(Of T) (the Blend behaviours library): a behaviour for elements of
' type T, whose AssociatedObject is typed T.
Public MustInherit Class Behavior(Of T As DependencyObject)
    Inherits Behavior

    Protected Sub New()
        MyBase.New(GetType(T))
    End Sub

    Protected Shadows ReadOnly Property AssociatedObject As T
        Get
            Return CType(MyBase.AssociatedObject, T)
        End Get
    End Property

End Class

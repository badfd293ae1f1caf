''' <summary>
''' Carries a data context into a grid's resources, so that its columns, which are outside the visual tree and see no
''' data context, can bind to it through {StaticResource}.
''' </summary>
Public Class JaltaRioDataGridBindingProxy
    Inherits Freezable

    Public Shared ReadOnly DataProperty As DependencyProperty =
        DependencyProperty.Register("Data", GetType(Object), GetType(JaltaRioDataGridBindingProxy))

    Public Property Data As Object
        Get
            Return GetValue(DataProperty)
        End Get
        Set(value As Object)
            SetValue(DataProperty, value)
        End Set
    End Property

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New JaltaRioDataGridBindingProxy
    End Function

End Class

''' <summary>Expander whose opening can be refused: Antes_Expandir is raised first and Cancelar keeps it closed.</summary>
Public Class JaltaRioExpander
    Inherits Expander

    Public Event Antes_Expandir(sender As Object, e As Antes_ExpandirEventArgs)

    Private _Revertendo As Boolean

    Protected Overrides Sub OnExpanded()
        If Not _Revertendo Then
            Dim Args As New Antes_ExpandirEventArgs
            RaiseEvent Antes_Expandir(Me, Args)
            If Args.Cancelar Then
                _Revertendo = True
                IsExpanded = False
                _Revertendo = False
                Return
            End If
        End If
        MyBase.OnExpanded()
    End Sub

    Protected Overrides Sub OnCollapsed()
        If _Revertendo Then Return
        MyBase.OnCollapsed()
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' Titulo, Rotulo and HeaderContent are other names of the header.
        If e.Property Is TituloProperty OrElse e.Property Is RotuloProperty OrElse e.Property Is HeaderContentProperty Then Header = e.NewValue
    End Sub

    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(Object), GetType(JaltaRioExpander))
    Public Property Titulo As Object
        Get
            Return GetValue(TituloProperty)
        End Get
        Set(value As Object)
            SetValue(TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RotuloProperty As DependencyProperty = DependencyProperty.Register("Rotulo", GetType(Object), GetType(JaltaRioExpander))
    Public Property Rotulo As Object
        Get
            Return GetValue(RotuloProperty)
        End Get
        Set(value As Object)
            SetValue(RotuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderContentProperty As DependencyProperty = DependencyProperty.Register("HeaderContent", GetType(Object), GetType(JaltaRioExpander))
    Public Property HeaderContent As Object
        Get
            Return GetValue(HeaderContentProperty)
        End Get
        Set(value As Object)
            SetValue(HeaderContentProperty, value)
        End Set
    End Property

End Class

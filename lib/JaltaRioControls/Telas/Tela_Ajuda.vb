''' <summary>Help panel laid over part of a popup or screen; its text is given as Ajuda.</summary>
Public Class Tela_Ajuda
    Inherits ContentControl

    Public Shared ReadOnly AjudaProperty As DependencyProperty = DependencyProperty.Register("Ajuda", GetType(Object), GetType(Tela_Ajuda), New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, Tela_Ajuda).Content = e.NewValue))

    Public Property Ajuda As Object
        Get
            Return GetValue(AjudaProperty)
        End Get
        Set(value As Object)
            SetValue(AjudaProperty, value)
        End Set
    End Property

End Class

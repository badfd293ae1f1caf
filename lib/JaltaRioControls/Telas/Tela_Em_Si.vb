''' <summary>Inner grid of a screen with its real content; disabled while something is shown over it.</summary>
Public Class Tela_Em_Si
    Inherits Grid

    Public Shared ReadOnly IDProperty As DependencyProperty = DependencyProperty.Register("ID", GetType(String), GetType(Tela_Em_Si))

    Public Property ID As String
        Get
            Return CStr(GetValue(IDProperty))
        End Get
        Set(value As String)
            SetValue(IDProperty, value)
        End Set
    End Property

End Class

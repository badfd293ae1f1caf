''' <summary>
''' The screens' small vector icon in a text colour: the figure of Data, fitted to its size and
''' filled with Foreground.
''' </summary>
Public Class Code_Path_Icone
    Inherits Code_Path_Padrao

    Public Shared ReadOnly ForegroundProperty As DependencyProperty = DependencyProperty.Register("Foreground", GetType(Brush), GetType(Code_Path_Icone), New PropertyMetadata(Nothing, Sub(d, e) CType(d, Code_Path_Icone).Fill = CType(e.NewValue, Brush)))

    Public Property Foreground As Brush
        Get
            Return CType(GetValue(ForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(ForegroundProperty, value)
        End Set
    End Property

    Public Sub New()
        Stretch = Stretch.Uniform
    End Sub

End Class

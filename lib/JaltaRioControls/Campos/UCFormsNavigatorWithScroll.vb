Public Class UCFormsNavigatorWithScroll
    Inherits UserControl

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly CanDisableProperty As DependencyProperty = DependencyProperty.Register("CanDisable", GetType(Boolean), GetType(UCFormsNavigatorWithScroll))
    Public Property CanDisable As Boolean
        Get
            Return CType(GetValue(CanDisableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CanDisableProperty, value)
        End Set
    End Property
    #End Region

End Class

Public Class JaltaRioSmartLabel
    Inherits Label

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Alinhamento_VerticalProperty As DependencyProperty = DependencyProperty.Register("Alinhamento_Vertical", GetType(String), GetType(JaltaRioSmartLabel))
    Public Property Alinhamento_Vertical As String
        Get
            Return CType(GetValue(Alinhamento_VerticalProperty), String)
        End Get
        Set(value As String)
            SetValue(Alinhamento_VerticalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostrarLupaProperty As DependencyProperty = DependencyProperty.Register("MostrarLupa", GetType(Boolean), GetType(JaltaRioSmartLabel))
    Public Property MostrarLupa As Boolean
        Get
            Return CType(GetValue(MostrarLupaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostrarLupaProperty, value)
        End Set
    End Property
    #End Region

End Class

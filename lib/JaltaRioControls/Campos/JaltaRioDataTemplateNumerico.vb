Public Class JaltaRioDataTemplateNumerico
    Inherits JaltaRioTextBlockNumerico

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly MoedaProperty As DependencyProperty = DependencyProperty.Register("Moeda", GetType(Boolean), GetType(JaltaRioDataTemplateNumerico))
    Public Property Moeda As Boolean
        Get
            Return CType(GetValue(MoedaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MoedaProperty, value)
        End Set
    End Property
    #End Region

End Class

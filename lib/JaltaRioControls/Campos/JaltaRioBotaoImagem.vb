Public Class JaltaRioBotaoImagem
    Inherits JaltaRioButton

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly CabecalhoTemplateProperty As DependencyProperty = DependencyProperty.Register("CabecalhoTemplate", GetType(Object), GetType(JaltaRioBotaoImagem))
    Public Property CabecalhoTemplate As Object
        Get
            Return GetValue(CabecalhoTemplateProperty)
        End Get
        Set(value As Object)
            SetValue(CabecalhoTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageSource_NuloProperty As DependencyProperty = DependencyProperty.Register("ImageSource_Nulo", GetType(Object), GetType(JaltaRioBotaoImagem))
    Public Property ImageSource_Nulo As Object
        Get
            Return GetValue(ImageSource_NuloProperty)
        End Get
        Set(value As Object)
            SetValue(ImageSource_NuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageSource_Nao_NuloProperty As DependencyProperty = DependencyProperty.Register("ImageSource_Nao_Nulo", GetType(Object), GetType(JaltaRioBotaoImagem))
    Public Property ImageSource_Nao_Nulo As Object
        Get
            Return GetValue(ImageSource_Nao_NuloProperty)
        End Get
        Set(value As Object)
            SetValue(ImageSource_Nao_NuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolipProperty As DependencyProperty = DependencyProperty.Register("Toolip", GetType(String), GetType(JaltaRioBotaoImagem))
    Public Property Toolip As String
        Get
            Return CType(GetValue(ToolipProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Cabecalho", GetType(String), GetType(JaltaRioBotaoImagem))
    Public Property Cabecalho As String
        Get
            Return CType(GetValue(CabecalhoProperty), String)
        End Get
        Set(value As String)
            SetValue(CabecalhoProperty, value)
        End Set
    End Property
    #End Region

End Class

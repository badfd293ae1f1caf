Public Class JaltaRioLista_Item
    Inherits ContentControl

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Campo_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Campo_Obrigatorio", GetType(Boolean), GetType(JaltaRioLista_Item))
    Public Property Campo_Obrigatorio As Boolean
        Get
            Return CType(GetValue(Campo_ObrigatorioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoProperty As DependencyProperty = DependencyProperty.Register("Tipo", GetType(String), GetType(JaltaRioLista_Item))
    Public Property Tipo As String
        Get
            Return CType(GetValue(TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescricaoProperty As DependencyProperty = DependencyProperty.Register("Descricao", GetType(String), GetType(JaltaRioLista_Item))
    Public Property Descricao As String
        Get
            Return CType(GetValue(DescricaoProperty), String)
        End Get
        Set(value As String)
            SetValue(DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioLista_Item), New PropertyMetadata(Nothing, Sub(d, e) CType(d, ContentControl).Content = e.NewValue))
    Public Property Texto As String
        Get
            Return CType(GetValue(TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StringFormatProperty As DependencyProperty = DependencyProperty.Register("StringFormat", GetType(String), GetType(JaltaRioLista_Item))
    Public Property StringFormat As String
        Get
            Return CType(GetValue(StringFormatProperty), String)
        End Get
        Set(value As String)
            SetValue(StringFormatProperty, value)
        End Set
    End Property
    #End Region

End Class

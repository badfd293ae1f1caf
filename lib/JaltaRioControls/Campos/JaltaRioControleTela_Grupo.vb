Public Class JaltaRioControleTela_Grupo
    Inherits HeaderedContentControl

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Botao_AbertoProperty As DependencyProperty = DependencyProperty.Register("Botao_Aberto", GetType(Boolean), GetType(JaltaRioControleTela_Grupo))
    Public Property Botao_Aberto As Boolean
        Get
            Return CType(GetValue(Botao_AbertoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Botao_AbertoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipos_TooltipProperty As DependencyProperty = DependencyProperty.Register("Tipos_Tooltip", GetType(Object), GetType(JaltaRioControleTela_Grupo))
    Public Property Tipos_Tooltip As Object
        Get
            Return GetValue(Tipos_TooltipProperty)
        End Get
        Set(value As Object)
            SetValue(Tipos_TooltipProperty, value)
        End Set
    End Property
    #End Region

End Class

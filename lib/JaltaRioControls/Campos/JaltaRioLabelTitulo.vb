Public Class JaltaRioLabelTitulo
    Inherits Label

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioLabelTitulo))
    Public Property Texto As String
        Get
            Return CType(GetValue(TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Fonte_Tamanho", GetType(Double), GetType(JaltaRioLabelTitulo))
    Public Property Fonte_Tamanho As Double
        Get
            Return CType(GetValue(Fonte_TamanhoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Fonte_TamanhoProperty, value)
        End Set
    End Property
    #End Region

End Class

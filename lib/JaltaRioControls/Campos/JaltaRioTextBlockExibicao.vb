Public Class JaltaRioTextBlockExibicao
    Inherits TextBox

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly ExibicaoProperty As DependencyProperty = DependencyProperty.Register("Exibicao", GetType(Object), GetType(JaltaRioTextBlockExibicao))
    Public Property Exibicao As Object
        Get
            Return CType(GetValue(ExibicaoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(ExibicaoProperty, value)
        End Set
    End Property
    #End Region

End Class

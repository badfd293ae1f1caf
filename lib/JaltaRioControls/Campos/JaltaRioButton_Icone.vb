Public Class JaltaRioButton_Icone
    Inherits JaltaRioButton

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Tamanho_IconeProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Icone", GetType(Object), GetType(JaltaRioButton_Icone))
    Public Property Tamanho_Icone As Object
        Get
            Return GetValue(Tamanho_IconeProperty)
        End Get
        Set(value As Object)
            SetValue(Tamanho_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_RedondoProperty As DependencyProperty = DependencyProperty.Register("Botao_Redondo", GetType(Boolean), GetType(JaltaRioButton_Icone))
    Public Property Botao_Redondo As Boolean
        Get
            Return CType(GetValue(Botao_RedondoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Botao_RedondoProperty, value)
        End Set
    End Property
    #End Region

End Class

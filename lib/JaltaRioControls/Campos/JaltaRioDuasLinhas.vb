Public Class JaltaRioDuasLinhas
    Inherits Control

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Linha1Property As DependencyProperty = DependencyProperty.Register("Linha1", GetType(Object), GetType(JaltaRioDuasLinhas))
    Public Property Linha1 As Object
        Get
            Return CType(GetValue(Linha1Property), Object)
        End Get
        Set(value As Object)
            SetValue(Linha1Property, value)
        End Set
    End Property

    Public Shared ReadOnly Linha2Property As DependencyProperty = DependencyProperty.Register("Linha2", GetType(Object), GetType(JaltaRioDuasLinhas))
    Public Property Linha2 As Object
        Get
            Return CType(GetValue(Linha2Property), Object)
        End Get
        Set(value As Object)
            SetValue(Linha2Property, value)
        End Set
    End Property

    Public Shared ReadOnly InativoProperty As DependencyProperty = DependencyProperty.Register("Inativo", GetType(Object), GetType(JaltaRioDuasLinhas))
    Public Property Inativo As Object
        Get
            Return CType(GetValue(InativoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(InativoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FixoProperty As DependencyProperty = DependencyProperty.Register("Fixo", GetType(Object), GetType(JaltaRioDuasLinhas))
    Public Property Fixo As Object
        Get
            Return CType(GetValue(FixoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(FixoProperty, value)
        End Set
    End Property
    #End Region

End Class

Public Class JaltaRioGridBorda
    Inherits Border

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Cor_FundoProperty As DependencyProperty = DependencyProperty.Register("Cor_Fundo", GetType(String), GetType(JaltaRioGridBorda))
    Public Property Cor_Fundo As String
        Get
            Return CType(GetValue(Cor_FundoProperty), String)
        End Get
        Set(value As String)
            SetValue(Cor_FundoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Espessura_BordaProperty As DependencyProperty = DependencyProperty.Register("Espessura_Borda", GetType(Integer), GetType(JaltaRioGridBorda))
    Public Property Espessura_Borda As Integer
        Get
            Return CType(GetValue(Espessura_BordaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Espessura_BordaProperty, value)
        End Set
    End Property
    #End Region

End Class

Public Class JaltaRioGridBorda
    Inherits Border

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Cor_FundoProperty As DependencyProperty = DependencyProperty.Register("Cor_Fundo", GetType(String), GetType(JaltaRioGridBorda), New PropertyMetadata(Nothing, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, Border).Background = CType(New BrushConverter().ConvertFromString(CStr(e.NewValue)), Brush)))
    Public Property Cor_Fundo As String
        Get
            Return CType(GetValue(Cor_FundoProperty), String)
        End Get
        Set(value As String)
            SetValue(Cor_FundoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Espessura_BordaProperty As DependencyProperty = DependencyProperty.Register("Espessura_Borda", GetType(Object), GetType(JaltaRioGridBorda), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, Border).BorderThickness = New Thickness(CDbl(e.NewValue))))
    Public Property Espessura_Borda As Object
        Get
            Return GetValue(Espessura_BordaProperty)
        End Get
        Set(value As Object)
            SetValue(Espessura_BordaProperty, value)
        End Set
    End Property
    #End Region

End Class

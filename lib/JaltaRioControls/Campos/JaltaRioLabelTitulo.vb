Public Class JaltaRioLabelTitulo
    Inherits Label

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioLabelTitulo), New PropertyMetadata(Nothing, Sub(d, e) CType(d, Label).Content = e.NewValue))
    Public Property Texto As String
        Get
            Return CType(GetValue(TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Fonte_Tamanho", GetType(Object), GetType(JaltaRioLabelTitulo), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, Label).FontSize = CDbl(e.NewValue)))
    Public Property Fonte_Tamanho As Object
        Get
            Return GetValue(Fonte_TamanhoProperty)
        End Get
        Set(value As Object)
            SetValue(Fonte_TamanhoProperty, value)
        End Set
    End Property
    #End Region

End Class

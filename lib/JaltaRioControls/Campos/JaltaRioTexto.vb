Public Class JaltaRioTexto
    Inherits TextBlock

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioTexto), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBlock).Text = Convert.ToString(e.NewValue)))
    Public Property Texto As String
        Get
            Return CType(GetValue(TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property
    #End Region

End Class

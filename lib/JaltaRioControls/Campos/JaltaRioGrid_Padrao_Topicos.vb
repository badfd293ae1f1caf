Public Class JaltaRioGrid_Padrao_Topicos
    Inherits ContentControl

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioGrid_Padrao_Topicos), New PropertyMetadata(Nothing, Sub(d, e) CType(d, ContentControl).Content = e.NewValue))
    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_Codigo_HelpProperty As DependencyProperty = DependencyProperty.Register("Texto_Codigo_Help", GetType(String), GetType(JaltaRioGrid_Padrao_Topicos))
    Public Property Texto_Codigo_Help As String
        Get
            Return CType(GetValue(Texto_Codigo_HelpProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_Codigo_HelpProperty, value)
        End Set
    End Property
    #End Region

End Class

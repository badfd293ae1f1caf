Public Class JaltaRioImage
    Inherits Image

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly StretchImageProperty As DependencyProperty = DependencyProperty.Register("StretchImage", GetType(String), GetType(JaltaRioImage))
    Public Property StretchImage As String
        Get
            Return CType(GetValue(StretchImageProperty), String)
        End Get
        Set(value As String)
            SetValue(StretchImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemProperty As DependencyProperty = DependencyProperty.Register("Imagem", GetType(Object), GetType(JaltaRioImage))
    Public Property Imagem As Object
        Get
            Return CType(GetValue(ImagemProperty), Object)
        End Get
        Set(value As Object)
            SetValue(ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ZoomAtivadoProperty As DependencyProperty = DependencyProperty.Register("ZoomAtivado", GetType(Boolean), GetType(JaltaRioImage))
    Public Property ZoomAtivado As Boolean
        Get
            Return CType(GetValue(ZoomAtivadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ZoomAtivadoProperty, value)
        End Set
    End Property
    #End Region

End Class

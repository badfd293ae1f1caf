Public Class JaltaRioLabel
    Inherits Label

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Pinar_CondicionalProperty As DependencyProperty = DependencyProperty.Register("Pinar_Condicional", GetType(Object), GetType(JaltaRioLabel))
    Public Property Pinar_Condicional As Object
        Get
            Return CType(GetValue(Pinar_CondicionalProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Pinar_CondicionalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FraseProperty As DependencyProperty = DependencyProperty.Register("Frase", GetType(String), GetType(JaltaRioLabel))
    Public Property Frase As String
        Get
            Return CType(GetValue(FraseProperty), String)
        End Get
        Set(value As String)
            SetValue(FraseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(Object), GetType(JaltaRioLabel))
    Public Property Text As Object
        Get
            Return CType(GetValue(TextProperty), Object)
        End Get
        Set(value As Object)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioLabel))
    Public Property Texto As String
        Get
            Return CType(GetValue(TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioLabel))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NegritoProperty As DependencyProperty = DependencyProperty.Register("Negrito", GetType(Boolean), GetType(JaltaRioLabel))
    Public Property Negrito As Boolean
        Get
            Return CType(GetValue(NegritoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(NegritoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemProperty As DependencyProperty = DependencyProperty.Register("Imagem", GetType(String), GetType(JaltaRioLabel))
    Public Property Imagem As String
        Get
            Return CType(GetValue(ImagemProperty), String)
        End Get
        Set(value As String)
            SetValue(ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_Estilo_ControleProperty As DependencyProperty = DependencyProperty.Register("IdealSoft_Estilo_Controle", GetType(String), GetType(JaltaRioLabel))
    Public Property IdealSoft_Estilo_Controle As String
        Get
            Return CType(GetValue(IdealSoft_Estilo_ControleProperty), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_Estilo_ControleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextAlignmentProperty As DependencyProperty = DependencyProperty.Register("TextAlignment", GetType(String), GetType(JaltaRioLabel))
    Public Property TextAlignment As String
        Get
            Return CType(GetValue(TextAlignmentProperty), String)
        End Get
        Set(value As String)
            SetValue(TextAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PinarProperty As DependencyProperty = DependencyProperty.Register("Pinar", GetType(Boolean), GetType(JaltaRioLabel))
    Public Property Pinar As Boolean
        Get
            Return CType(GetValue(PinarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PinarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PinarNoLabelProperty As DependencyProperty = DependencyProperty.Register("PinarNoLabel", GetType(Boolean), GetType(JaltaRioLabel))
    Public Property PinarNoLabel As Boolean
        Get
            Return CType(GetValue(PinarNoLabelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PinarNoLabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PinadoProperty As DependencyProperty = DependencyProperty.Register("Pinado", GetType(Boolean), GetType(JaltaRioLabel))
    Public Property Pinado As Boolean
        Get
            Return CType(GetValue(PinadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PinadoProperty, value)
        End Set
    End Property
    #End Region

End Class

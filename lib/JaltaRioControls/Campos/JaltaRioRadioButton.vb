Public Class JaltaRioRadioButton
    Inherits RadioButton

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly API_AgendamentosProperty As DependencyProperty = DependencyProperty.Register("API_Agendamentos", GetType(Boolean), GetType(JaltaRioRadioButton))
    Public Property API_Agendamentos As Boolean
        Get
            Return CType(GetValue(API_AgendamentosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(API_AgendamentosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Parent_BackgroundProperty As DependencyProperty = DependencyProperty.Register("Parent_Background", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Parent_Background As String
        Get
            Return CType(GetValue(Parent_BackgroundProperty), String)
        End Get
        Set(value As String)
            SetValue(Parent_BackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HabilitadoProperty As DependencyProperty = DependencyProperty.Register("Habilitado", GetType(Boolean), GetType(JaltaRioRadioButton))
    Public Property Habilitado As Boolean
        Get
            Return CType(GetValue(HabilitadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HabilitadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tag1Property As DependencyProperty = DependencyProperty.Register("Tag1", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Tag1 As String
        Get
            Return CType(GetValue(Tag1Property), String)
        End Get
        Set(value As String)
            SetValue(Tag1Property, value)
        End Set
    End Property

    Public Shared ReadOnly Zoom_aplicadoProperty As DependencyProperty = DependencyProperty.Register("Zoom_aplicado", GetType(Double), GetType(JaltaRioRadioButton))
    Public Property Zoom_aplicado As Double
        Get
            Return CType(GetValue(Zoom_aplicadoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Zoom_aplicadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Texto As String
        Get
            Return CType(GetValue(TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataObjectProperty As DependencyProperty = DependencyProperty.Register("DataObject", GetType(Object), GetType(JaltaRioRadioButton))
    Public Property DataObject As Object
        Get
            Return CType(GetValue(DataObjectProperty), Object)
        End Get
        Set(value As Object)
            SetValue(DataObjectProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValueColumnProperty As DependencyProperty = DependencyProperty.Register("ValueColumn", GetType(String), GetType(JaltaRioRadioButton))
    Public Property ValueColumn As String
        Get
            Return CType(GetValue(ValueColumnProperty), String)
        End Get
        Set(value As String)
            SetValue(ValueColumnProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelTextProperty As DependencyProperty = DependencyProperty.Register("LabelText", GetType(Object), GetType(JaltaRioRadioButton))
    Public Property LabelText As Object
        Get
            Return CType(GetValue(LabelTextProperty), Object)
        End Get
        Set(value As Object)
            SetValue(LabelTextProperty, value)
        End Set
    End Property
    #End Region

End Class

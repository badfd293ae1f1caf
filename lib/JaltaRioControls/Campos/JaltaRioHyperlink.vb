Public Class JaltaRioHyperlink
    Inherits Documents.Hyperlink

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Hyperlink_ClickProperty As DependencyProperty = DependencyProperty.Register("Hyperlink_Click", GetType(Boolean), GetType(JaltaRioHyperlink))
    Public Property Hyperlink_Click As Boolean
        Get
            Return CType(GetValue(Hyperlink_ClickProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Hyperlink_ClickProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Comando_ClickProperty As DependencyProperty = DependencyProperty.Register("Comando_Click", GetType(String), GetType(JaltaRioHyperlink))
    Public Property Comando_Click As String
        Get
            Return CType(GetValue(Comando_ClickProperty), String)
        End Get
        Set(value As String)
            SetValue(Comando_ClickProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Controle_OrigemProperty As DependencyProperty = DependencyProperty.Register("Controle_Origem", GetType(String), GetType(JaltaRioHyperlink))
    Public Property Controle_Origem As String
        Get
            Return CType(GetValue(Controle_OrigemProperty), String)
        End Get
        Set(value As String)
            SetValue(Controle_OrigemProperty, value)
        End Set
    End Property
    #End Region

End Class

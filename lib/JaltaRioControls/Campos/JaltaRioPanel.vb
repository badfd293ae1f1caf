Public Class JaltaRioPanel
    Inherits Grid

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly BackgroundWPFProperty As DependencyProperty = DependencyProperty.Register("BackgroundWPF", GetType(String), GetType(JaltaRioPanel), New PropertyMetadata(Nothing, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, Panel).Background = CType(New BrushConverter().ConvertFromString(CStr(e.NewValue)), Brush)))
    Public Property BackgroundWPF As String
        Get
            Return CType(GetValue(BackgroundWPFProperty), String)
        End Get
        Set(value As String)
            SetValue(BackgroundWPFProperty, value)
        End Set
    End Property
    #End Region

End Class

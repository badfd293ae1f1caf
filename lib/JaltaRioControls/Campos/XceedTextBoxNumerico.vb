Public Class XceedTextBoxNumerico
    Inherits JaltaRioTextBoxNumerico

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly PreviewTextInput_WasFiredProperty As DependencyProperty = DependencyProperty.Register("PreviewTextInput_WasFired", GetType(String), GetType(XceedTextBoxNumerico))
    Public Property PreviewTextInput_WasFired As String
        Get
            Return CType(GetValue(PreviewTextInput_WasFiredProperty), String)
        End Get
        Set(value As String)
            SetValue(PreviewTextInput_WasFiredProperty, value)
        End Set
    End Property
    #End Region

End Class

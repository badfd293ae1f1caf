Public Class JaltaRioCheckBoxPadrao
    Inherits JaltaRioCheckBox

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Texto_BotoesProperty As DependencyProperty = DependencyProperty.Register("Texto_Botoes", GetType(String), GetType(JaltaRioCheckBoxPadrao))
    Public Property Texto_Botoes As String
        Get
            Return CType(GetValue(Texto_BotoesProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_BotoesProperty, value)
        End Set
    End Property
    #End Region

End Class

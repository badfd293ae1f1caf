Public Class JaltaRioButton_CheckBox
    Inherits CheckBox

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Label_TextoProperty As DependencyProperty = DependencyProperty.Register("Label_Texto", GetType(String), GetType(JaltaRioButton_CheckBox))
    Public Property Label_Texto As String
        Get
            Return CType(GetValue(Label_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_TextoProperty, value)
        End Set
    End Property
    #End Region

End Class

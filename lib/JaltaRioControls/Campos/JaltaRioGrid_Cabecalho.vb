Public Class JaltaRioGrid_Cabecalho
    Inherits Grid

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Tela_EnumProperty As DependencyProperty = DependencyProperty.Register("Tela_Enum", GetType(Object), GetType(JaltaRioGrid_Cabecalho))
    Public Property Tela_Enum As Object
        Get
            Return GetValue(Tela_EnumProperty)
        End Get
        Set(value As Object)
            SetValue(Tela_EnumProperty, value)
        End Set
    End Property
    #End Region

End Class

Public Class Image_Menu_Action
    Inherits Image

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Estilo_ImagemProperty As DependencyProperty = DependencyProperty.Register("Estilo_Imagem", GetType(String), GetType(Image_Menu_Action))
    Public Property Estilo_Imagem As String
        Get
            Return CType(GetValue(Estilo_ImagemProperty), String)
        End Get
        Set(value As String)
            SetValue(Estilo_ImagemProperty, value)
        End Set
    End Property
    #End Region

End Class

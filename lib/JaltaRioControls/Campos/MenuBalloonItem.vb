Public Class MenuBalloonItem
    Inherits MenuItem

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly SlotProperty As DependencyProperty = DependencyProperty.Register("Slot", GetType(Integer), GetType(MenuBalloonItem))
    Public Property Slot As Integer
        Get
            Return CType(GetValue(SlotProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(SlotProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoImagemProperty As DependencyProperty = DependencyProperty.Register("TipoImagem", GetType(String), GetType(MenuBalloonItem))
    Public Property TipoImagem As String
        Get
            Return CType(GetValue(TipoImagemProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(MenuBalloonItem))
    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property
    #End Region

End Class

''' <summary>Item de menu em balão; Text é o título do item.</summary>
Public Class MenuBalloonItem
    Inherits MenuItem

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(MenuBalloonItem), New PropertyMetadata(Nothing, Sub(d, e) CType(d, MenuItem).Header = e.NewValue))

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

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
    #End Region

End Class

''' <summary>Imagem das telas: Imagem é a figura mostrada, e ImagemChanged avisa quando ela muda.</summary>
Public Class JaltaRioImage
    Inherits Image

    Public Event ImagemChanged(sender As Object, e As EventArgs)

    Public Shared ReadOnly ImagemProperty As DependencyProperty = DependencyProperty.Register("Imagem", GetType(ImageSource), GetType(JaltaRioImage), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Imagem_Mudou))

    Public Property Imagem As ImageSource
        Get
            Return CType(GetValue(ImagemProperty), ImageSource)
        End Get
        Set(value As ImageSource)
            SetValue(ImagemProperty, value)
        End Set
    End Property

    Private Shared Sub Imagem_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Figura As JaltaRioImage = CType(d, JaltaRioImage)
        Figura.Source = CType(e.NewValue, ImageSource)
        Figura.Avisar_Mudanca()
    End Sub

    Private Sub Avisar_Mudanca()
        RaiseEvent ImagemChanged(Me, EventArgs.Empty)
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly StretchImageProperty As DependencyProperty = DependencyProperty.Register("StretchImage", GetType(String), GetType(JaltaRioImage), New PropertyMetadata(Nothing, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, Image).Stretch = CType([Enum].Parse(GetType(Stretch), CStr(e.NewValue)), Stretch)))
    Public Property StretchImage As String
        Get
            Return CType(GetValue(StretchImageProperty), String)
        End Get
        Set(value As String)
            SetValue(StretchImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ZoomAtivadoProperty As DependencyProperty = DependencyProperty.Register("ZoomAtivado", GetType(Boolean), GetType(JaltaRioImage))
    Public Property ZoomAtivado As Boolean
        Get
            Return CType(GetValue(ZoomAtivadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ZoomAtivadoProperty, value)
        End Set
    End Property
    #End Region

End Class

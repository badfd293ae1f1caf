''' <summary>
''' Área com zoom: o conteúdo aparece na escala de Escala_Zoom, e Aproximar_Item rola até um item
''' (depois de avisar Preparando_Aproximar, em que a tela pode trocar o item).
''' </summary>
Public Class JaltaRioControleZoom
    Inherits ContentControl

    Private ReadOnly _Escala As New ScaleTransform(1, 1)

    Public Event Preparando_Aproximar(ByRef e As JaltaRioControleZoom_Aproximar_EventArgs)

    Public Sub New()
        LayoutTransform = _Escala
    End Sub

    Public Shared ReadOnly Escala_ZoomProperty As DependencyProperty = DependencyProperty.Register("Escala_Zoom", GetType(Double), GetType(JaltaRioControleZoom), New PropertyMetadata(1.0, AddressOf Escala_Mudou))

    Public Property Escala_Zoom As Double
        Get
            Return CDbl(GetValue(Escala_ZoomProperty))
        End Get
        Set(value As Double)
            SetValue(Escala_ZoomProperty, value)
        End Set
    End Property

    Private Shared Sub Escala_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Zoom As JaltaRioControleZoom = CType(d, JaltaRioControleZoom)
        Dim Escala As Double = Math.Max(0.05, CDbl(e.NewValue))
        Zoom._Escala.ScaleX = Escala
        Zoom._Escala.ScaleY = Escala
    End Sub

    ''' <summary>Rola até o item, deixando a margem em volta dele.</summary>
    Public Sub Aproximar_Item(Item As FrameworkElement, Margem As Double)
        Dim Args As New JaltaRioControleZoom_Aproximar_EventArgs With {.Objeto_Aproximar = Item}
        RaiseEvent Preparando_Aproximar(Args)
        Dim Alvo As FrameworkElement = TryCast(Args.Objeto_Aproximar, FrameworkElement)
        If Alvo Is Nothing Then Return
        Alvo.BringIntoView(New Rect(-Margem, -Margem, Alvo.ActualWidth + 2 * Margem, Alvo.ActualHeight + 2 * Margem))
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class

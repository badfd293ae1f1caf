Imports System.Windows.Media.Animation

''' <summary>
''' Posto entre os itens de um menu ou painel, faz os itens do mesmo Slot (Slot_Pertence) entrarem
''' deslizando para a direita quando aparecem.
''' </summary>
Public Class Animacao_HLoad_Para_Direita
    Inherits FrameworkElement

    Public Sub New()
        Visibility = Visibility.Collapsed
    End Sub

    Public Shared ReadOnly Slot_PertenceProperty As DependencyProperty = DependencyProperty.Register("Slot_Pertence", GetType(Integer), GetType(Animacao_HLoad_Para_Direita), New PropertyMetadata(0))
    Public Shared ReadOnly MarkupExtension_Local_AnimacaoProperty As DependencyProperty = DependencyProperty.Register("MarkupExtension_Local_Animacao", GetType(Object), GetType(Animacao_HLoad_Para_Direita))

    Public Property Slot_Pertence As Integer
        Get
            Return CInt(GetValue(Slot_PertenceProperty))
        End Get
        Set(value As Integer)
            SetValue(Slot_PertenceProperty, value)
        End Set
    End Property

    Public Property MarkupExtension_Local_Animacao As Object
        Get
            Return GetValue(MarkupExtension_Local_AnimacaoProperty)
        End Get
        Set(value As Object)
            SetValue(MarkupExtension_Local_AnimacaoProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnVisualParentChanged(oldParent As DependencyObject)
        MyBase.OnVisualParentChanged(oldParent)
        Dim Pai As DependencyObject = If(Parent, VisualTreeHelper.GetParent(Me))
        If Pai Is Nothing Then Return
        For Each Item As Object In LogicalTreeHelper.GetChildren(Pai)
            Dim Elemento As FrameworkElement = TryCast(Item, FrameworkElement)
            If Elemento Is Nothing OrElse Elemento Is Me Then Continue For
            Dim Slot As Object = Elemento.GetType().GetProperty("Slot")?.GetValue(Elemento, Nothing)
            If Slot Is Nothing OrElse CStr(Slot) <> CStr(Slot_Pertence) Then Continue For
            AddHandler Elemento.Loaded, AddressOf Deslizar
        Next
    End Sub

    ''' <summary>Where the items start from, in pixels along X (negative: from the left).</summary>
    Protected Overridable ReadOnly Property Deslocamento As Double
        Get
            Return -40
        End Get
    End Property

    Private Sub Deslizar(sender As Object, e As RoutedEventArgs)
        Dim Elemento As FrameworkElement = CType(sender, FrameworkElement)
        RemoveHandler Elemento.Loaded, AddressOf Deslizar
        Dim Mover As New TranslateTransform()
        Elemento.RenderTransform = Mover
        Mover.BeginAnimation(TranslateTransform.XProperty, New DoubleAnimation(Deslocamento, 0, TimeSpan.FromMilliseconds(250)))
        Elemento.BeginAnimation(OpacityProperty, New DoubleAnimation(0, 1, TimeSpan.FromMilliseconds(250)))
    End Sub

End Class

Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup

''' <summary>
''' A small floating panel (mostly help texts) shown next to the control that asked for it. Mostrar opens it
''' anchored to that control; it closes when the user clicks elsewhere, presses Esc or its close button, or when
''' Fechar is called. Situacao tells whether it is still up.
''' </summary>
<ContentProperty("Content")>
Public Class JaltaRioPopup
    Inherits Popup

    ''' <summary>Called once the popup is on screen.</summary>
    Public Delegate Sub DepoisMostrar()

    Private ReadOnly _Moldura As New Border
    Private ReadOnly _Texto_Titulo As New TextBlock With {.FontWeight = FontWeights.Bold, .Margin = New Thickness(0, 0, 8, 4), .VerticalAlignment = VerticalAlignment.Center, .TextWrapping = TextWrapping.Wrap}
    Private ReadOnly _B_Fechar As New Button With {.Content = "X", .Width = 24, .Focusable = False, .Background = Brushes.Transparent, .BorderThickness = New Thickness(0), .VerticalAlignment = VerticalAlignment.Top}
    Private ReadOnly _Barra_Titulo As New DockPanel
    Private ReadOnly _Conteudo As New ContentPresenter
    Private _Situacao As JaltaRioPopup_Situacao = JaltaRioPopup_Situacao.Fechado
    Private _Depois_Mostrar As DepoisMostrar

    Public Sub New()
        StaysOpen = False
        AllowsTransparency = True
        Placement = PlacementMode.Bottom
        DockPanel.SetDock(_B_Fechar, Dock.Right)
        _Barra_Titulo.Children.Add(_B_Fechar)
        _Barra_Titulo.Children.Add(_Texto_Titulo)
        DockPanel.SetDock(_Barra_Titulo, Dock.Top)
        Dim Painel As New DockPanel
        Painel.Children.Add(_Barra_Titulo)
        Painel.Children.Add(_Conteudo)
        _Moldura.Child = Painel
        _Moldura.SetBinding(Border.BackgroundProperty, New Binding("Background") With {.Source = Me})
        _Moldura.SetBinding(Border.BorderBrushProperty, New Binding("BorderBrush") With {.Source = Me})
        _Moldura.SetBinding(Border.BorderThicknessProperty, New Binding("BorderThickness") With {.Source = Me})
        _Moldura.SetBinding(Border.PaddingProperty, New Binding("Padding") With {.Source = Me})
        _Moldura.SetBinding(Documents.TextElement.ForegroundProperty, New Binding("Foreground") With {.Source = Me, .TargetNullValue = Brushes.Black})
        Child = _Moldura
        AddHandler _B_Fechar.Click, Sub(s, e)
                                        RaiseEvent Fechar_Click(Me, e)
                                        Fechar()
                                    End Sub
        AddHandler _Moldura.PreviewKeyDown, Sub(s, e) If e.Key = Key.Escape Then Fechar() : e.Handled = True
        Atualizar_Titulo()
    End Sub

    ''' <summary>Whether the popup is up (Aberto) or not (Fechado).</summary>
    Public Property Situacao As JaltaRioPopup_Situacao
        Get
            Return _Situacao
        End Get
        Private Set(value As JaltaRioPopup_Situacao)
            _Situacao = value
        End Set
    End Property

    ''' <summary>Shows the popup next to Ancora (or to Dono when no anchor is given); Depois_Mostrar runs once it is up.</summary>
    Public Sub Mostrar(Dono As Object, Optional Ancora As Object = Nothing, Optional Depois_Mostrar As DepoisMostrar = Nothing)
        Dim Alvo = TryCast(If(Ancora, Dono), UIElement)
        PlacementTarget = Alvo
        If Alvo Is Nothing Then Placement = PlacementMode.Center
        If DataContext Is Nothing AndAlso TypeOf Dono Is FrameworkElement Then DataContext = DirectCast(Dono, FrameworkElement).DataContext
        _Depois_Mostrar = Depois_Mostrar
        IsOpen = True
    End Sub

    ''' <summary>Closes the popup.</summary>
    Public Sub Fechar()
        IsOpen = False
    End Sub

    ''' <summary>Raised when the user closes the popup with its close button.</summary>
    Public Event Fechar_Click(sender As Object, e As RoutedEventArgs)

    Protected Overrides Sub OnOpened(e As EventArgs)
        Situacao = JaltaRioPopup_Situacao.Aberto
        MyBase.OnOpened(e)
        _Moldura.Focusable = True
        _Moldura.Focus()
        Dim Acao = _Depois_Mostrar
        _Depois_Mostrar = Nothing
        If Acao IsNot Nothing Then Acao()
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        Situacao = JaltaRioPopup_Situacao.Fechado
        MyBase.OnClosed(e)
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ContentProperty OrElse e.Property Is ConteudoProperty OrElse e.Property Is PopupProperty Then
            _Conteudo.Content = e.NewValue
        ElseIf e.Property Is TitleProperty OrElse e.Property Is TituloProperty OrElse e.Property Is Texto_TituloProperty OrElse
               e.Property Is SubmituloProperty OrElse e.Property Is JaltaRioCustomWindow.ExibirFecharProperty Then
            Atualizar_Titulo()
        End If
    End Sub

    Friend ReadOnly Property Texto_Do_Titulo As String
        Get
            Return _Texto_Titulo.Text
        End Get
    End Property

    ''' <summary>Hides the popup's own title bar when its content brings one (CabecalhoPopup).</summary>
    Friend Sub Ocultar_Barra_Titulo()
        _Barra_Propria_Oculta = True
        _Barra_Titulo.Visibility = Visibility.Collapsed
    End Sub

    Private _Barra_Propria_Oculta As Boolean

    Private Sub Atualizar_Titulo()
        Dim Texto = If(Titulo, If(Title, Texto_Titulo))
        If Not String.IsNullOrEmpty(Submitulo) Then Texto = If(String.IsNullOrEmpty(Texto), Submitulo, Texto & vbNewLine & Submitulo)
        _Texto_Titulo.Text = Texto
        _B_Fechar.Visibility = If(JaltaRioCustomWindow.GetExibirFechar(Me), Visibility.Visible, Visibility.Collapsed)
        _Barra_Titulo.Visibility = If(_Barra_Propria_Oculta OrElse String.IsNullOrEmpty(Texto) AndAlso _B_Fechar.Visibility <> Visibility.Visible, Visibility.Collapsed, Visibility.Visible)
    End Sub

#Region "Properties"

    ''' <summary>The popup's content under its other names (XAML property elements).</summary>
    Public Shared ReadOnly ConteudoProperty As DependencyProperty = DependencyProperty.Register("Conteudo", GetType(Object), GetType(JaltaRioPopup))
    Public Property Conteudo As Object
        Get
            Return GetValue(ConteudoProperty)
        End Get
        Set(value As Object)
            SetValue(ConteudoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PopupProperty As DependencyProperty = DependencyProperty.Register("Popup", GetType(Object), GetType(JaltaRioPopup))
    Public Property Popup As Object
        Get
            Return GetValue(PopupProperty)
        End Get
        Set(value As Object)
            SetValue(PopupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ContentProperty As DependencyProperty = DependencyProperty.Register("Content", GetType(Object), GetType(JaltaRioPopup))
    Public Property Content As Object
        Get
            Return GetValue(ContentProperty)
        End Get
        Set(value As Object)
            SetValue(ContentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(JaltaRioPopup))
    Public Property Title As String
        Get
            Return CStr(GetValue(TitleProperty))
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioPopup))
    Public Property Titulo As String
        Get
            Return CStr(GetValue(TituloProperty))
        End Get
        Set(value As String)
            SetValue(TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SubmituloProperty As DependencyProperty = DependencyProperty.Register("Submitulo", GetType(String), GetType(JaltaRioPopup))
    Public Property Submitulo As String
        Get
            Return CStr(GetValue(SubmituloProperty))
        End Get
        Set(value As String)
            SetValue(SubmituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_TituloProperty As DependencyProperty = DependencyProperty.Register("Texto_Titulo", GetType(String), GetType(JaltaRioPopup))
    Public Property Texto_Titulo As String
        Get
            Return CStr(GetValue(Texto_TituloProperty))
        End Get
        Set(value As String)
            SetValue(Texto_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PaddingProperty As DependencyProperty = DependencyProperty.Register("Padding", GetType(Thickness), GetType(JaltaRioPopup))
    Public Property Padding As Thickness
        Get
            Return CType(GetValue(PaddingProperty), Thickness)
        End Get
        Set(value As Thickness)
            SetValue(PaddingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BorderBrushProperty As DependencyProperty = DependencyProperty.Register("BorderBrush", GetType(Brush), GetType(JaltaRioPopup))
    Public Property BorderBrush As Brush
        Get
            Return CType(GetValue(BorderBrushProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(BorderBrushProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BorderThicknessProperty As DependencyProperty = DependencyProperty.Register("BorderThickness", GetType(Thickness), GetType(JaltaRioPopup))
    Public Property BorderThickness As Thickness
        Get
            Return CType(GetValue(BorderThicknessProperty), Thickness)
        End Get
        Set(value As Thickness)
            SetValue(BorderThicknessProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BackgroundProperty As DependencyProperty = DependencyProperty.Register("Background", GetType(Brush), GetType(JaltaRioPopup), New PropertyMetadata(Brushes.White))
    Public Property Background As Brush
        Get
            Return CType(GetValue(BackgroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(BackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ForegroundProperty As DependencyProperty = DependencyProperty.Register("Foreground", GetType(Brush), GetType(JaltaRioPopup))
    Public Property Foreground As Brush
        Get
            Return CType(GetValue(ForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(ForegroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CapturaSairProperty As DependencyProperty = DependencyProperty.Register("CapturaSair", GetType(String), GetType(JaltaRioPopup))
    Public Property CapturaSair As String
        Get
            Return CStr(GetValue(CapturaSairProperty))
        End Get
        Set(value As String)
            SetValue(CapturaSairProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowInTaskbarProperty As DependencyProperty = DependencyProperty.Register("ShowInTaskbar", GetType(Boolean), GetType(JaltaRioPopup), New PropertyMetadata(False))
    Public Property ShowInTaskbar As Boolean
        Get
            Return CBool(GetValue(ShowInTaskbarProperty))
        End Get
        Set(value As Boolean)
            SetValue(ShowInTaskbarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DefaultButtonSizeProperty As DependencyProperty = DependencyProperty.Register("DefaultButtonSize", GetType(Size), GetType(JaltaRioPopup))
    Public Property DefaultButtonSize As Size
        Get
            Return CType(GetValue(DefaultButtonSizeProperty), Size)
        End Get
        Set(value As Size)
            SetValue(DefaultButtonSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorProperty As DependencyProperty = DependencyProperty.Register("Cor", GetType(String), GetType(JaltaRioPopup))
    Public Property Cor As String
        Get
            Return CStr(GetValue(CorProperty))
        End Get
        Set(value As String)
            SetValue(CorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EstiloProperty As DependencyProperty = DependencyProperty.Register("Estilo", GetType(String), GetType(JaltaRioPopup))
    Public Property Estilo As String
        Get
            Return CStr(GetValue(EstiloProperty))
        End Get
        Set(value As String)
            SetValue(EstiloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly WindowStartupLocationProperty As DependencyProperty = DependencyProperty.Register("WindowStartupLocation", GetType(WindowStartupLocation), GetType(JaltaRioPopup), New PropertyMetadata(WindowStartupLocation.Manual))
    Public Property WindowStartupLocation As WindowStartupLocation
        Get
            Return CType(GetValue(WindowStartupLocationProperty), WindowStartupLocation)
        End Get
        Set(value As WindowStartupLocation)
            SetValue(WindowStartupLocationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly WindowStyleProperty As DependencyProperty = DependencyProperty.Register("WindowStyle", GetType(WindowStyle), GetType(JaltaRioPopup), New PropertyMetadata(WindowStyle.None))
    Public Property WindowStyle As WindowStyle
        Get
            Return CType(GetValue(WindowStyleProperty), WindowStyle)
        End Get
        Set(value As WindowStyle)
            SetValue(WindowStyleProperty, value)
        End Set
    End Property

#End Region

    ''' <summary>The body of the popup given as a template (help texts written as a style's Template): shown as its content.</summary>
    Public Shared ReadOnly TemplateProperty As DependencyProperty = DependencyProperty.Register("Template", GetType(ControlTemplate), GetType(JaltaRioPopup), New PropertyMetadata(Nothing, AddressOf Template_Alterado))
    Public Property Template As ControlTemplate
        Get
            Return CType(GetValue(TemplateProperty), ControlTemplate)
        End Get
        Set(value As ControlTemplate)
            SetValue(TemplateProperty, value)
        End Set
    End Property

    Private Shared Sub Template_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, JaltaRioPopup).Content = If(e.NewValue Is Nothing, Nothing, New Control With {.Template = CType(e.NewValue, ControlTemplate)})
    End Sub

End Class

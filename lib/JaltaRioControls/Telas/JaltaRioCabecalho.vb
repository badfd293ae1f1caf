''' <summary>
''' Header of a screen: icon, title and subtitle, the screen's own content slots, and the buttons that dock or
''' undock, minimise, maximise/restore and close the screen. Each action first raises its Antes_ event
''' (ControleTelaEventArgs.Cancelar stops it) and, for dock/undock/close, its Depois_ event when done.
''' Elements written inside the header (Itens) go to its left, centre or right (JaltaRioCabecalho_Item.Alinhamento,
''' JaltaRioCabecalho_ItemPrincipal.Posicao; anything else to the centre).
''' </summary>
<System.Windows.Markup.ContentProperty("Itens")>
Public Class JaltaRioCabecalho
    Inherits ContentControl

#Region "Events"

    Public Shared ReadOnly Antes_FecharEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Antes_Fechar", RoutingStrategy.Bubble, GetType(ControleTelaEventHandler), GetType(JaltaRioCabecalho))
    Public Shared ReadOnly Antes_AcoplarEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Antes_Acoplar", RoutingStrategy.Bubble, GetType(ControleTelaEventHandler), GetType(JaltaRioCabecalho))
    Public Shared ReadOnly Antes_DesacoplarEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Antes_Desacoplar", RoutingStrategy.Bubble, GetType(ControleTelaEventHandler), GetType(JaltaRioCabecalho))
    Public Shared ReadOnly Antes_MaximizarEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Antes_Maximizar", RoutingStrategy.Bubble, GetType(ControleTelaEventHandler), GetType(JaltaRioCabecalho))
    Public Shared ReadOnly Antes_MinimizarEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Antes_Minimizar", RoutingStrategy.Bubble, GetType(ControleTelaEventHandler), GetType(JaltaRioCabecalho))
    Public Shared ReadOnly Antes_RestaurarEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Antes_Restaurar", RoutingStrategy.Bubble, GetType(ControleTelaEventHandler), GetType(JaltaRioCabecalho))

    Public Custom Event Antes_Fechar As ControleTelaEventHandler
        AddHandler(value As ControleTelaEventHandler)
            Me.AddHandler(Antes_FecharEvent, value)
        End AddHandler
        RemoveHandler(value As ControleTelaEventHandler)
            Me.RemoveHandler(Antes_FecharEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As ControleTelaEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Custom Event Antes_Acoplar As ControleTelaEventHandler
        AddHandler(value As ControleTelaEventHandler)
            Me.AddHandler(Antes_AcoplarEvent, value)
        End AddHandler
        RemoveHandler(value As ControleTelaEventHandler)
            Me.RemoveHandler(Antes_AcoplarEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As ControleTelaEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Custom Event Antes_Desacoplar As ControleTelaEventHandler
        AddHandler(value As ControleTelaEventHandler)
            Me.AddHandler(Antes_DesacoplarEvent, value)
        End AddHandler
        RemoveHandler(value As ControleTelaEventHandler)
            Me.RemoveHandler(Antes_DesacoplarEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As ControleTelaEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Custom Event Antes_Maximizar As ControleTelaEventHandler
        AddHandler(value As ControleTelaEventHandler)
            Me.AddHandler(Antes_MaximizarEvent, value)
        End AddHandler
        RemoveHandler(value As ControleTelaEventHandler)
            Me.RemoveHandler(Antes_MaximizarEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As ControleTelaEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Custom Event Antes_Minimizar As ControleTelaEventHandler
        AddHandler(value As ControleTelaEventHandler)
            Me.AddHandler(Antes_MinimizarEvent, value)
        End AddHandler
        RemoveHandler(value As ControleTelaEventHandler)
            Me.RemoveHandler(Antes_MinimizarEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As ControleTelaEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Custom Event Antes_Restaurar As ControleTelaEventHandler
        AddHandler(value As ControleTelaEventHandler)
            Me.AddHandler(Antes_RestaurarEvent, value)
        End AddHandler
        RemoveHandler(value As ControleTelaEventHandler)
            Me.RemoveHandler(Antes_RestaurarEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As ControleTelaEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>Raised by Salvar_Click: the header's save action, handled by the screen.</summary>
    Public Shared ReadOnly SalvarEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Salvar", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(JaltaRioCabecalho))

    Public Custom Event Salvar As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            Me.AddHandler(SalvarEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            Me.RemoveHandler(SalvarEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Event Depois_Fechar(sender As Object, e As RoutedEventArgs)
    Public Event Depois_Acoplar(sender As Object, e As RoutedEventArgs)
    Public Event Depois_Desacoplar(sender As Object, e As RoutedEventArgs)

#End Region

    Private ReadOnly _Texto_Titulo As New TextBlock With {.FontWeight = FontWeights.Bold, .FontSize = 16, .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(8, 0, 8, 0), .TextTrimming = TextTrimming.CharacterEllipsis}
    Private ReadOnly _Texto_Subtitulo As New TextBlock With {.VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(0, 0, 8, 0), .Opacity = 0.8}
    Private ReadOnly _Imagem_Icone As New ContentPresenter With {.VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(6, 0, 0, 0), .MaxHeight = 32}
    Private ReadOnly _B_Acoplar As Button = Criar_Botao("⇱", "Acoplar / desacoplar a tela")
    Private ReadOnly _B_Minimizar As Button = Criar_Botao("_", "Minimizar")
    Private ReadOnly _B_Maximizar As Button = Criar_Botao("□", "Maximizar / restaurar")
    Private ReadOnly _B_Fechar As Button = Criar_Botao("X", "Fechar")
    Private ReadOnly _Moldura As New Border With {.MinHeight = 32}
    Private ReadOnly _Itens As New System.Collections.ObjectModel.ObservableCollection(Of Object)
    Private ReadOnly _Itens_Esquerda As New StackPanel With {.Orientation = Orientation.Horizontal}
    Private ReadOnly _Itens_Centro As New StackPanel With {.Orientation = Orientation.Horizontal}
    Private ReadOnly _Itens_Direita As New StackPanel With {.Orientation = Orientation.Horizontal}

    ''' <summary>The elements written inside the header.</summary>
    Public ReadOnly Property Itens As System.Collections.ObjectModel.ObservableCollection(Of Object)
        Get
            Return _Itens
        End Get
    End Property

    Private Sub Itens_Alterados(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        _Itens_Esquerda.Children.Clear()
        _Itens_Centro.Children.Clear()
        _Itens_Direita.Children.Clear()
        For Each Item In _Itens
            Dim Elemento = TryCast(Item, UIElement)
            If Elemento Is Nothing Then Elemento = New ContentPresenter With {.Content = Item}
            Dim Lado As String = ""
            If TypeOf Item Is JaltaRioCabecalho_Item Then Lado = DirectCast(Item, JaltaRioCabecalho_Item).Alinhamento
            If TypeOf Item Is JaltaRioCabecalho_ItemPrincipal Then Lado = DirectCast(Item, JaltaRioCabecalho_ItemPrincipal).Posicao
            Select Case If(Lado, "").ToLowerInvariant()
                Case "esquerda", "left"
                    _Itens_Esquerda.Children.Add(Elemento)
                Case "direita", "right"
                    _Itens_Direita.Children.Add(Elemento)
                Case Else
                    _Itens_Centro.Children.Add(Elemento)
            End Select
        Next
    End Sub

    Public Sub New()
        Dim Painel As New DockPanel With {.LastChildFill = True}

        Dim Esquerda As New StackPanel With {.Orientation = Orientation.Horizontal}
        Esquerda.Children.Add(_Imagem_Icone)
        Esquerda.Children.Add(_Texto_Titulo)
        Esquerda.Children.Add(_Texto_Subtitulo)
        Esquerda.Children.Add(Slot(Titulo_ConteudoProperty))
        Esquerda.Children.Add(Slot(Cabecalho_Esquerda_ConteudoProperty))
        Esquerda.Children.Add(Slot(LeftProperty))
        Esquerda.Children.Add(Slot(Extras_Cabecalho_EsquerdaProperty))
        Esquerda.Children.Add(_Itens_Esquerda)
        DockPanel.SetDock(Esquerda, Dock.Left)

        Dim Direita As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
        Direita.Children.Add(Slot(Cabecalho_Direita_ConteudoProperty))
        Direita.Children.Add(Slot(Banner_DireitaProperty))
        Direita.Children.Add(Slot(Opcoes_HeaderProperty))
        Direita.Children.Add(Slot(Servico_NegocioProperty))
        Direita.Children.Add(Slot(B_1Property))
        Direita.Children.Add(Slot(BotoesProperty))
        Direita.Children.Add(_Itens_Direita)
        Direita.Children.Add(_B_Acoplar)
        Direita.Children.Add(_B_Minimizar)
        Direita.Children.Add(_B_Maximizar)
        Direita.Children.Add(_B_Fechar)
        DockPanel.SetDock(Direita, Dock.Right)

        Dim Meio As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Center}
        Meio.Children.Add(Slot(CentroProperty))
        Meio.Children.Add(Slot(Texto_CentralProperty))
        Dim Conteudo As New ContentPresenter With {.VerticalAlignment = VerticalAlignment.Center}
        Conteudo.SetBinding(ContentPresenter.ContentProperty, New Binding("Content") With {.Source = Me})
        Meio.Children.Add(Conteudo)
        Meio.Children.Add(_Itens_Centro)
        AddHandler _Itens.CollectionChanged, AddressOf Itens_Alterados

        Painel.Children.Add(Esquerda)
        Painel.Children.Add(Direita)
        Painel.Children.Add(Meio)

        _Moldura.Child = Painel
        _Moldura.SetBinding(Border.BackgroundProperty, New Binding("Background") With {.Source = Me})
        _Moldura.SetBinding(Border.BorderBrushProperty, New Binding("BorderBrush") With {.Source = Me})
        _Moldura.SetBinding(Border.BorderThicknessProperty, New Binding("BorderThickness") With {.Source = Me})
        _Moldura.SetBinding(Border.PaddingProperty, New Binding("Padding") With {.Source = Me})

        Dim Modelo As New ControlTemplate(GetType(JaltaRioCabecalho))
        Modelo.VisualTree = New FrameworkElementFactory(GetType(ContentPresenter))
        Template = Nothing
        AddVisualChild(_Moldura)
        AddLogicalChild(_Moldura)

        AddHandler _B_Fechar.Click, Sub() Fechar()
        AddHandler _B_Minimizar.Click, Sub() Minimizar()
        AddHandler _B_Maximizar.Click, Sub() Maximizar_Restaurar()
        AddHandler _B_Acoplar.Click, Sub() Acoplar_Desacoplar()
        AddHandler _Moldura.MouseLeftButtonDown, AddressOf Moldura_MouseLeftButtonDown
        AddHandler Loaded, Sub() Atualizar_Botoes()
    End Sub

    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return 1
        End Get
    End Property

    Protected Overrides Function GetVisualChild(index As Integer) As Visual
        Return _Moldura
    End Function

    Protected Overrides Function MeasureOverride(constraint As Size) As Size
        _Moldura.Measure(constraint)
        Return _Moldura.DesiredSize
    End Function

    Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
        _Moldura.Arrange(New Rect(arrangeBounds))
        Return arrangeBounds
    End Function

    Private Shared Function Criar_Botao(Texto As String, Dica As String) As Button
        Return New Button With {.Content = Texto, .ToolTip = Dica, .Width = 30, .Margin = New Thickness(2, 0, 0, 0), .Focusable = False, .Background = Brushes.Transparent, .BorderThickness = New Thickness(0), .VerticalAlignment = VerticalAlignment.Center}
    End Function

    Private Function Slot(Propriedade As DependencyProperty) As ContentPresenter
        Dim Presenter As New ContentPresenter With {.VerticalAlignment = VerticalAlignment.Center}
        Presenter.SetBinding(ContentPresenter.ContentProperty, New Binding With {.Source = Me, .Path = New PropertyPath(Propriedade)})
        Return Presenter
    End Function

#Region "The screen the header belongs to"

    ''' <summary>The screen whose header this is: the nearest JaltaRioTela_Acoplavel, unless a plain UserControl is nearer.</summary>
    Private ReadOnly Property Tela As JaltaRioTela_Acoplavel
        Get
            Dim Elemento As DependencyObject = Me
            Do
                Elemento = If(VisualTreeHelper.GetParent(Elemento), LogicalTreeHelper.GetParent(Elemento))
                If Elemento Is Nothing Then Return Nothing
                If TypeOf Elemento Is JaltaRioTela_Acoplavel Then Return DirectCast(Elemento, JaltaRioTela_Acoplavel)
                If TypeOf Elemento Is UserControl OrElse TypeOf Elemento Is Window Then Return Nothing
            Loop
        End Get
    End Property

    Private ReadOnly Property Janela As Window
        Get
            Dim T = Tela
            If T IsNot Nothing Then Return T.Janela_Responsavel
            Return Window.GetWindow(Me)
        End Get
    End Property

    Private Sub Atualizar_Botoes()
        Dim T = Tela
        Dim Desacoplavel = T IsNot Nothing AndAlso T.Menu_Pai IsNot Nothing AndAlso T.Exibe_Desacoplar
        _B_Acoplar.Visibility = If(Mostra_Acoplar_Desacoplar AndAlso Desacoplavel, Visibility.Visible, Visibility.Collapsed)
        _B_Minimizar.Visibility = If(Mostra_Minimizar AndAlso Minimize AndAlso CanMinimize AndAlso Not Ocultar_Minimizar AndAlso Minimizar_Visivel = Visibility.Visible, Visibility.Visible, Visibility.Collapsed)
        _B_Maximizar.Visibility = If(Mostra_Maximizar_Restaurar AndAlso Maximize AndAlso Maximizar AndAlso Maximizar_Visivel = Visibility.Visible AndAlso (T Is Nothing OrElse T.Exibir_Resize), Visibility.Visible, Visibility.Collapsed)
        _B_Fechar.Visibility = If(Mostra_Fechar AndAlso Fechar_Visivel = Visibility.Visible, Visibility.Visible, Visibility.Collapsed)
        _Moldura.CornerRadius = If(Mostrar_Chanfro, New CornerRadius(8, 8, 0, 0), New CornerRadius(0))
        If String.IsNullOrEmpty(Titulo) AndAlso T IsNot Nothing Then _Texto_Titulo.Text = T.Titulo
    End Sub

    Private Shared Sub Titulo_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Cabecalho = DirectCast(d, JaltaRioCabecalho)
        If e.Property Is TituloProperty Then
            Cabecalho._Texto_Titulo.Text = Cabecalho.Titulo
        Else
            Cabecalho.Titulo = If(e.NewValue Is Nothing, "", e.NewValue.ToString())
        End If
    End Sub

    Private Shared Sub Subtitulo_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Cabecalho = DirectCast(d, JaltaRioCabecalho)
        Cabecalho.Subtitulo = If(e.NewValue Is Nothing, "", e.NewValue.ToString())
    End Sub

    Private Shared Sub Botoes_Alterados(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, JaltaRioCabecalho).Atualizar_Botoes()
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is SubtituloProperty Then
            _Texto_Subtitulo.Text = Subtitulo
        ElseIf e.Property Is IconeProperty Then
            Dim Fonte = TryCast(e.NewValue, ImageSource)
            _Imagem_Icone.Content = If(Fonte IsNot Nothing, CObj(New Image With {.Source = Fonte, .Height = 24}), e.NewValue)
        ElseIf e.Property Is Mostra_FecharProperty OrElse e.Property Is Mostra_MinimizarProperty OrElse
               e.Property Is Mostra_Maximizar_RestaurarProperty OrElse e.Property Is Mostrar_ChanfroProperty Then
            Atualizar_Botoes()
        End If
    End Sub

#End Region

#Region "Actions"

    ''' <summary>Options of the header that callers pass along (e.g. to dialogs shown in the screen).</summary>
    Public Enum Botoes_Controle_Tela
        Nenhum = 0
        Mostrar_Chanfro = 1
    End Enum

    ''' <summary>Runs the header's save action (Salvar) when Salvar_Enabled allows it.</summary>
    Public Sub Salvar_Click()
        If Not Salvar_Enabled Then Return
        RaiseEvent Salvar(Me, New RoutedEventArgs(SalvarEvent, Me))
    End Sub

    ''' <summary>Closes the screen: raises Antes_Fechar and, unless a handler cancels, closes it and raises Depois_Fechar.</summary>
    Public Sub Fechar()
        Dim Args As New ControleTelaEventArgs(Antes_FecharEvent, Me)
        RaiseEvent Antes_Fechar(Me, Args)
        If Args.Cancelar Then Return
        Dim T = Tela
        If T IsNot Nothing Then
            T.Fechar()
        Else
            Dim J = Window.GetWindow(Me)
            If J IsNot Nothing AndAlso Localiza_UserControl() Is Nothing Then J.Close()
        End If
        RaiseEvent Depois_Fechar(Me, New RoutedEventArgs(Nothing, Me))
    End Sub

    Private Function Localiza_UserControl() As UserControl
        Dim Elemento As DependencyObject = VisualTreeHelper.GetParent(Me)
        Do While Elemento IsNot Nothing AndAlso Not TypeOf Elemento Is Window
            If TypeOf Elemento Is UserControl Then Return DirectCast(Elemento, UserControl)
            Elemento = VisualTreeHelper.GetParent(Elemento)
        Loop
        Return Nothing
    End Function

    ''' <summary>Docks an undocked screen or undocks a docked one (Antes_/Depois_ events around it).</summary>
    Public Sub Acoplar_Desacoplar()
        Dim T = Tela
        If T Is Nothing Then Return
        If T.Acoplado Then
            Dim Args As New ControleTelaEventArgs(Antes_DesacoplarEvent, Me)
            RaiseEvent Antes_Desacoplar(Me, Args)
            If Args.Cancelar Then Return
            T.Desacoplar()
            RaiseEvent Depois_Desacoplar(Me, New RoutedEventArgs(Nothing, Me))
        Else
            Dim Args As New ControleTelaEventArgs(Antes_AcoplarEvent, Me)
            RaiseEvent Antes_Acoplar(Me, Args)
            If Args.Cancelar Then Return
            T.Acoplar()
            RaiseEvent Depois_Acoplar(Me, New RoutedEventArgs(Nothing, Me))
        End If
        Atualizar_Botoes()
    End Sub

    ''' <summary>Maximises the window of the screen, or restores it when maximised.</summary>
    Public Sub Maximizar_Restaurar()
        Dim J = Janela
        If J Is Nothing Then Return
        Dim Maximizando = J.WindowState <> WindowState.Maximized
        Dim Args As New ControleTelaEventArgs(If(Maximizando, Antes_MaximizarEvent, Antes_RestaurarEvent), Me)
        If Maximizando Then
            RaiseEvent Antes_Maximizar(Me, Args)
        Else
            RaiseEvent Antes_Restaurar(Me, Args)
        End If
        If Args.Cancelar Then Return
        J.WindowState = If(Maximizando, WindowState.Maximized, WindowState.Normal)
    End Sub

    ''' <summary>Minimises the window of the screen.</summary>
    Public Sub Minimizar()
        Dim J = Janela
        If J Is Nothing Then Return
        Dim Args As New ControleTelaEventArgs(Antes_MinimizarEvent, Me)
        RaiseEvent Antes_Minimizar(Me, Args)
        If Args.Cancelar Then Return
        J.WindowState = WindowState.Minimized
    End Sub

    Private Sub Moldura_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        If Not Permitir_Arrastar OrElse e.ClickCount > 1 Then Return
        Dim T = Tela
        If T IsNot Nothing AndAlso T._Janela_Host IsNot Nothing AndAlso e.ButtonState = MouseButtonState.Pressed Then T._Janela_Host.DragMove()
    End Sub

#End Region

#Region "Properties"

    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Titulo As String
        Get
            Return CStr(GetValue(TituloProperty))
        End Get
        Set(value As String)
            SetValue(TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Title As String
        Get
            Return CStr(GetValue(TitleProperty))
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Caption As String
        Get
            Return CStr(GetValue(CaptionProperty))
        End Get
        Set(value As String)
            SetValue(CaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Titulo_Cabecalho", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Titulo_Cabecalho As String
        Get
            Return CStr(GetValue(Titulo_CabecalhoProperty))
        End Get
        Set(value As String)
            SetValue(Titulo_CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_TelaProperty As DependencyProperty = DependencyProperty.Register("Titulo_Tela", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Titulo_Tela As String
        Get
            Return CStr(GetValue(Titulo_TelaProperty))
        End Get
        Set(value As String)
            SetValue(Titulo_TelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Texto_Cabecalho", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Texto_Cabecalho As String
        Get
            Return CStr(GetValue(Texto_CabecalhoProperty))
        End Get
        Set(value As String)
            SetValue(Texto_CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Texto As String
        Get
            Return CStr(GetValue(TextoProperty))
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NomeProperty As DependencyProperty = DependencyProperty.Register("Nome", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Nome As String
        Get
            Return CStr(GetValue(NomeProperty))
        End Get
        Set(value As String)
            SetValue(NomeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_LabelProperty As DependencyProperty = DependencyProperty.Register("Nome_Label", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Nome_Label As String
        Get
            Return CStr(GetValue(Nome_LabelProperty))
        End Get
        Set(value As String)
            SetValue(Nome_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NomeTelaProperty As DependencyProperty = DependencyProperty.Register("NomeTela", GetType(Object), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property NomeTela As Object
        Get
            Return GetValue(NomeTelaProperty)
        End Get
        Set(value As Object)
            SetValue(NomeTelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(Object), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Header As Object
        Get
            Return GetValue(HeaderProperty)
        End Get
        Set(value As Object)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MensagemProperty As DependencyProperty = DependencyProperty.Register("Mensagem", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Mensagem As String
        Get
            Return CStr(GetValue(MensagemProperty))
        End Get
        Set(value As String)
            SetValue(MensagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Sub_TituloProperty As DependencyProperty = DependencyProperty.Register("Sub_Titulo", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Subtitulo_Alterado))
    Public Property Sub_Titulo As String
        Get
            Return CStr(GetValue(Sub_TituloProperty))
        End Get
        Set(value As String)
            SetValue(Sub_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SubTituloCabecalhoProperty As DependencyProperty = DependencyProperty.Register("SubTituloCabecalho", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Subtitulo_Alterado))
    Public Property SubTituloCabecalho As String
        Get
            Return CStr(GetValue(SubTituloCabecalhoProperty))
        End Get
        Set(value As String)
            SetValue(SubTituloCabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AboutProperty As DependencyProperty = DependencyProperty.Register("About", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Subtitulo_Alterado))
    Public Property About As String
        Get
            Return CStr(GetValue(AboutProperty))
        End Get
        Set(value As String)
            SetValue(AboutProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Span_DetalheProperty As DependencyProperty = DependencyProperty.Register("Span_Detalhe", GetType(String), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Subtitulo_Alterado))
    Public Property Span_Detalhe As String
        Get
            Return CStr(GetValue(Span_DetalheProperty))
        End Get
        Set(value As String)
            SetValue(Span_DetalheProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescricaoProperty As DependencyProperty = DependencyProperty.Register("Descricao", GetType(Object), GetType(JaltaRioCabecalho), New PropertyMetadata(Nothing, AddressOf Subtitulo_Alterado))
    Public Property Descricao As Object
        Get
            Return GetValue(DescricaoProperty)
        End Get
        Set(value As Object)
            SetValue(DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fechar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Fechar_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible, AddressOf Botoes_Alterados))
    Public Property Fechar_Visivel As Visibility
        Get
            Return CType(GetValue(Fechar_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Fechar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Minimizar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Minimizar_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible, AddressOf Botoes_Alterados))
    Public Property Minimizar_Visivel As Visibility
        Get
            Return CType(GetValue(Minimizar_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Minimizar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Maximizar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Maximizar_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible, AddressOf Botoes_Alterados))
    Public Property Maximizar_Visivel As Visibility
        Get
            Return CType(GetValue(Maximizar_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Maximizar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MinimizeProperty As DependencyProperty = DependencyProperty.Register("Minimize", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True, AddressOf Botoes_Alterados))
    Public Property Minimize As Boolean
        Get
            Return CBool(GetValue(MinimizeProperty))
        End Get
        Set(value As Boolean)
            SetValue(MinimizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaximizeProperty As DependencyProperty = DependencyProperty.Register("Maximize", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True, AddressOf Botoes_Alterados))
    Public Property Maximize As Boolean
        Get
            Return CBool(GetValue(MaximizeProperty))
        End Get
        Set(value As Boolean)
            SetValue(MaximizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NormalizeProperty As DependencyProperty = DependencyProperty.Register("Normalize", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True, AddressOf Botoes_Alterados))
    Public Property Normalize As Boolean
        Get
            Return CBool(GetValue(NormalizeProperty))
        End Get
        Set(value As Boolean)
            SetValue(NormalizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanMinimizeProperty As DependencyProperty = DependencyProperty.Register("CanMinimize", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True, AddressOf Botoes_Alterados))
    Public Property CanMinimize As Boolean
        Get
            Return CBool(GetValue(CanMinimizeProperty))
        End Get
        Set(value As Boolean)
            SetValue(CanMinimizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ocultar_MinimizarProperty As DependencyProperty = DependencyProperty.Register("Ocultar_Minimizar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False, AddressOf Botoes_Alterados))
    Public Property Ocultar_Minimizar As Boolean
        Get
            Return CBool(GetValue(Ocultar_MinimizarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Ocultar_MinimizarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaximizarProperty As DependencyProperty = DependencyProperty.Register("Maximizar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True, AddressOf Botoes_Alterados))
    Public Property Maximizar As Boolean
        Get
            Return CBool(GetValue(MaximizarProperty))
        End Get
        Set(value As Boolean)
            SetValue(MaximizarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_Acoplar_DesacoplarProperty As DependencyProperty = DependencyProperty.Register("Mostra_Acoplar_Desacoplar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True, AddressOf Botoes_Alterados))
    Public Property Mostra_Acoplar_Desacoplar As Boolean
        Get
            Return CBool(GetValue(Mostra_Acoplar_DesacoplarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostra_Acoplar_DesacoplarProperty, value)
        End Set
    End Property
    Public Shared ReadOnly SubtituloProperty As DependencyProperty = DependencyProperty.Register("Subtitulo", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Subtitulo As String
        Get
            Return CStr(GetValue(SubtituloProperty))
        End Get
        Set(value As String)
            SetValue(SubtituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconeProperty As DependencyProperty = DependencyProperty.Register("Icone", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Icone As Object
        Get
            Return GetValue(IconeProperty)
        End Get
        Set(value As Object)
            SetValue(IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_FecharProperty As DependencyProperty = DependencyProperty.Register("Mostra_Fechar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Mostra_Fechar As Boolean
        Get
            Return CBool(GetValue(Mostra_FecharProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostra_FecharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_MinimizarProperty As DependencyProperty = DependencyProperty.Register("Mostra_Minimizar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Mostra_Minimizar As Boolean
        Get
            Return CBool(GetValue(Mostra_MinimizarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostra_MinimizarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_Maximizar_RestaurarProperty As DependencyProperty = DependencyProperty.Register("Mostra_Maximizar_Restaurar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Mostra_Maximizar_Restaurar As Boolean
        Get
            Return CBool(GetValue(Mostra_Maximizar_RestaurarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostra_Maximizar_RestaurarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_ChanfroProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Chanfro", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Mostrar_Chanfro As Boolean
        Get
            Return CBool(GetValue(Mostrar_ChanfroProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_ChanfroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Permitir_ArrastarProperty As DependencyProperty = DependencyProperty.Register("Permitir_Arrastar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Permitir_Arrastar As Boolean
        Get
            Return CBool(GetValue(Permitir_ArrastarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Permitir_ArrastarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Salvar_EnabledProperty As DependencyProperty = DependencyProperty.Register("Salvar_Enabled", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Salvar_Enabled As Boolean
        Get
            Return CBool(GetValue(Salvar_EnabledProperty))
        End Get
        Set(value As Boolean)
            SetValue(Salvar_EnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cabecalho_Esquerda_ConteudoProperty As DependencyProperty = DependencyProperty.Register("Cabecalho_Esquerda_Conteudo", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Cabecalho_Esquerda_Conteudo As Object
        Get
            Return GetValue(Cabecalho_Esquerda_ConteudoProperty)
        End Get
        Set(value As Object)
            SetValue(Cabecalho_Esquerda_ConteudoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LeftProperty As DependencyProperty = DependencyProperty.Register("Left", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Left As Object
        Get
            Return GetValue(LeftProperty)
        End Get
        Set(value As Object)
            SetValue(LeftProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Extras_Cabecalho_EsquerdaProperty As DependencyProperty = DependencyProperty.Register("Extras_Cabecalho_Esquerda", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Extras_Cabecalho_Esquerda As Object
        Get
            Return GetValue(Extras_Cabecalho_EsquerdaProperty)
        End Get
        Set(value As Object)
            SetValue(Extras_Cabecalho_EsquerdaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_ConteudoProperty As DependencyProperty = DependencyProperty.Register("Titulo_Conteudo", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Titulo_Conteudo As Object
        Get
            Return GetValue(Titulo_ConteudoProperty)
        End Get
        Set(value As Object)
            SetValue(Titulo_ConteudoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CentroProperty As DependencyProperty = DependencyProperty.Register("Centro", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Centro As Object
        Get
            Return GetValue(CentroProperty)
        End Get
        Set(value As Object)
            SetValue(CentroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_CentralProperty As DependencyProperty = DependencyProperty.Register("Texto_Central", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Texto_Central As Object
        Get
            Return GetValue(Texto_CentralProperty)
        End Get
        Set(value As Object)
            SetValue(Texto_CentralProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cabecalho_Direita_ConteudoProperty As DependencyProperty = DependencyProperty.Register("Cabecalho_Direita_Conteudo", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Cabecalho_Direita_Conteudo As Object
        Get
            Return GetValue(Cabecalho_Direita_ConteudoProperty)
        End Get
        Set(value As Object)
            SetValue(Cabecalho_Direita_ConteudoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Banner_DireitaProperty As DependencyProperty = DependencyProperty.Register("Banner_Direita", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Banner_Direita As Object
        Get
            Return GetValue(Banner_DireitaProperty)
        End Get
        Set(value As Object)
            SetValue(Banner_DireitaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Opcoes_HeaderProperty As DependencyProperty = DependencyProperty.Register("Opcoes_Header", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Opcoes_Header As Object
        Get
            Return GetValue(Opcoes_HeaderProperty)
        End Get
        Set(value As Object)
            SetValue(Opcoes_HeaderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Servico_NegocioProperty As DependencyProperty = DependencyProperty.Register("Servico_Negocio", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Servico_Negocio As Object
        Get
            Return GetValue(Servico_NegocioProperty)
        End Get
        Set(value As Object)
            SetValue(Servico_NegocioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly B_1Property As DependencyProperty = DependencyProperty.Register("B_1", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property B_1 As Object
        Get
            Return GetValue(B_1Property)
        End Get
        Set(value As Object)
            SetValue(B_1Property, value)
        End Set
    End Property

    Public Shared ReadOnly BotoesProperty As DependencyProperty = DependencyProperty.Register("Botoes", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Botoes As Object
        Get
            Return GetValue(BotoesProperty)
        End Get
        Set(value As Object)
            SetValue(BotoesProperty, value)
        End Set
    End Property

#End Region

#Region "Attributes single screens set on their header"

    Public Shared ReadOnly VoltarProperty As DependencyProperty = DependencyProperty.Register("Voltar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Voltar As Boolean
        Get
            Return CBool(GetValue(VoltarProperty))
        End Get
        Set(value As Boolean)
            SetValue(VoltarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Voltar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Voltar_Visivel", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Voltar_Visivel As Boolean
        Get
            Return CBool(GetValue(Voltar_VisivelProperty))
        End Get
        Set(value As Boolean)
            SetValue(Voltar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Voltar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Voltar_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Collapsed))
    Public Property Botao_Voltar_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Voltar_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Voltar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Voltar_AlterarProperty As DependencyProperty = DependencyProperty.Register("Voltar_Alterar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Voltar_Alterar As String
        Get
            Return CStr(GetValue(Voltar_AlterarProperty))
        End Get
        Set(value As String)
            SetValue(Voltar_AlterarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_EnumProperty As DependencyProperty = DependencyProperty.Register("Tela_Enum", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Tela_Enum As Object
        Get
            Return GetValue(Tela_EnumProperty)
        End Get
        Set(value As Object)
            SetValue(Tela_EnumProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_PaiProperty As DependencyProperty = DependencyProperty.Register("Tela_Pai", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Tela_Pai As Object
        Get
            Return GetValue(Tela_PaiProperty)
        End Get
        Set(value As Object)
            SetValue(Tela_PaiProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_PrincipalProperty As DependencyProperty = DependencyProperty.Register("Tela_Principal", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Tela_Principal As Object
        Get
            Return GetValue(Tela_PrincipalProperty)
        End Get
        Set(value As Object)
            SetValue(Tela_PrincipalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_AcoplavelProperty As DependencyProperty = DependencyProperty.Register("Tela_Acoplavel", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Tela_Acoplavel As Object
        Get
            Return GetValue(Tela_AcoplavelProperty)
        End Get
        Set(value As Object)
            SetValue(Tela_AcoplavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_MasterProperty As DependencyProperty = DependencyProperty.Register("Tela_Master", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Tela_Master As Object
        Get
            Return GetValue(Tela_MasterProperty)
        End Get
        Set(value As Object)
            SetValue(Tela_MasterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Class_AcoplavelProperty As DependencyProperty = DependencyProperty.Register("Class_Acoplavel", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Class_Acoplavel As Object
        Get
            Return GetValue(Class_AcoplavelProperty)
        End Get
        Set(value As Object)
            SetValue(Class_AcoplavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_RaizProperty As DependencyProperty = DependencyProperty.Register("Tela_Raiz", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Tela_Raiz As Object
        Get
            Return GetValue(Tela_RaizProperty)
        End Get
        Set(value As Object)
            SetValue(Tela_RaizProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_Em_SiProperty As DependencyProperty = DependencyProperty.Register("Tela_Em_Si", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Tela_Em_Si As Object
        Get
            Return GetValue(Tela_Em_SiProperty)
        End Get
        Set(value As Object)
            SetValue(Tela_Em_SiProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_LupaProperty As DependencyProperty = DependencyProperty.Register("Botao_Lupa", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Botao_Lupa As Boolean
        Get
            Return CBool(GetValue(Botao_LupaProperty))
        End Get
        Set(value As Boolean)
            SetValue(Botao_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_BuscaProperty As DependencyProperty = DependencyProperty.Register("Botao_Busca", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Botao_Busca As Boolean
        Get
            Return CBool(GetValue(Botao_BuscaProperty))
        End Get
        Set(value As Boolean)
            SetValue(Botao_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_Botao_MaximizarProperty As DependencyProperty = DependencyProperty.Register("Estilo_Botao_Maximizar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Estilo_Botao_Maximizar As String
        Get
            Return CStr(GetValue(Estilo_Botao_MaximizarProperty))
        End Get
        Set(value As String)
            SetValue(Estilo_Botao_MaximizarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_Botao_FullScreenProperty As DependencyProperty = DependencyProperty.Register("Estilo_Botao_FullScreen", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Estilo_Botao_FullScreen As String
        Get
            Return CStr(GetValue(Estilo_Botao_FullScreenProperty))
        End Get
        Set(value As String)
            SetValue(Estilo_Botao_FullScreenProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_Botao_RestaurarProperty As DependencyProperty = DependencyProperty.Register("Estilo_Botao_Restaurar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Estilo_Botao_Restaurar As String
        Get
            Return CStr(GetValue(Estilo_Botao_RestaurarProperty))
        End Get
        Set(value As String)
            SetValue(Estilo_Botao_RestaurarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_HelpProperty As DependencyProperty = DependencyProperty.Register("Text_Help", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Text_Help As String
        Get
            Return CStr(GetValue(Text_HelpProperty))
        End Get
        Set(value As String)
            SetValue(Text_HelpProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Novo_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Padrao_Novo_Visibility", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Padrao_Novo_Visibility As Visibility
        Get
            Return CType(GetValue(Padrao_Novo_VisibilityProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Padrao_Novo_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Salvar_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Padrao_Salvar_Visibility", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Padrao_Salvar_Visibility As Visibility
        Get
            Return CType(GetValue(Padrao_Salvar_VisibilityProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Padrao_Salvar_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Excluir_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Padrao_Excluir_Visibility", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Padrao_Excluir_Visibility As Visibility
        Get
            Return CType(GetValue(Padrao_Excluir_VisibilityProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Padrao_Excluir_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Selecionar_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Padrao_Selecionar_Visibility", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Padrao_Selecionar_Visibility As Visibility
        Get
            Return CType(GetValue(Padrao_Selecionar_VisibilityProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Padrao_Selecionar_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_ImagemProperty As DependencyProperty = DependencyProperty.Register("Nome_Imagem", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Nome_Imagem As String
        Get
            Return CStr(GetValue(Nome_ImagemProperty))
        End Get
        Set(value As String)
            SetValue(Nome_ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoProperty As DependencyProperty = DependencyProperty.Register("Tipo", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Tipo As String
        Get
            Return CStr(GetValue(TipoProperty))
        End Get
        Set(value As String)
            SetValue(TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BotaoAjudaVisibilityProperty As DependencyProperty = DependencyProperty.Register("BotaoAjudaVisibility", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property BotaoAjudaVisibility As Visibility
        Get
            Return CType(GetValue(BotaoAjudaVisibilityProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(BotaoAjudaVisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BotaoPesquisarVisibilityProperty As DependencyProperty = DependencyProperty.Register("BotaoPesquisarVisibility", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property BotaoPesquisarVisibility As Visibility
        Get
            Return CType(GetValue(BotaoPesquisarVisibilityProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(BotaoPesquisarVisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Opcoes_Minimizar_ClickProperty As DependencyProperty = DependencyProperty.Register("Opcoes_Minimizar_Click", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Opcoes_Minimizar_Click As Boolean
        Get
            Return CBool(GetValue(Opcoes_Minimizar_ClickProperty))
        End Get
        Set(value As Boolean)
            SetValue(Opcoes_Minimizar_ClickProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Opcoes_Restaurar_ClickProperty As DependencyProperty = DependencyProperty.Register("Opcoes_Restaurar_Click", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Opcoes_Restaurar_Click As Boolean
        Get
            Return CBool(GetValue(Opcoes_Restaurar_ClickProperty))
        End Get
        Set(value As Boolean)
            SetValue(Opcoes_Restaurar_ClickProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Retorna_Caminho_IconeProperty As DependencyProperty = DependencyProperty.Register("Retorna_Caminho_Icone", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Retorna_Caminho_Icone As Object
        Get
            Return GetValue(Retorna_Caminho_IconeProperty)
        End Get
        Set(value As Object)
            SetValue(Retorna_Caminho_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Retorna_Icone_VisivelProperty As DependencyProperty = DependencyProperty.Register("Retorna_Icone_Visivel", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Retorna_Icone_Visivel As Object
        Get
            Return GetValue(Retorna_Icone_VisivelProperty)
        End Get
        Set(value As Object)
            SetValue(Retorna_Icone_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_DesfazerProperty As DependencyProperty = DependencyProperty.Register("Botao_Desfazer", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Botao_Desfazer As String
        Get
            Return CStr(GetValue(Botao_DesfazerProperty))
        End Get
        Set(value As String)
            SetValue(Botao_DesfazerProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_AjustarProperty As DependencyProperty = DependencyProperty.Register("Botao_Ajustar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Botao_Ajustar As String
        Get
            Return CStr(GetValue(Botao_AjustarProperty))
        End Get
        Set(value As String)
            SetValue(Botao_AjustarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_NovoProperty As DependencyProperty = DependencyProperty.Register("Botao_Novo", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Botao_Novo As String
        Get
            Return CStr(GetValue(Botao_NovoProperty))
        End Get
        Set(value As String)
            SetValue(Botao_NovoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_ExcluirProperty As DependencyProperty = DependencyProperty.Register("Botao_Excluir", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Botao_Excluir As String
        Get
            Return CStr(GetValue(Botao_ExcluirProperty))
        End Get
        Set(value As String)
            SetValue(Botao_ExcluirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_SalvarProperty As DependencyProperty = DependencyProperty.Register("Botao_Salvar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Botao_Salvar As String
        Get
            Return CStr(GetValue(Botao_SalvarProperty))
        End Get
        Set(value As String)
            SetValue(Botao_SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_BuscarProperty As DependencyProperty = DependencyProperty.Register("Botao_Buscar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Botao_Buscar As String
        Get
            Return CStr(GetValue(Botao_BuscarProperty))
        End Get
        Set(value As String)
            SetValue(Botao_BuscarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_CorProperty As DependencyProperty = DependencyProperty.Register("Icone_Cor", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Icone_Cor As String
        Get
            Return CStr(GetValue(Icone_CorProperty))
        End Get
        Set(value As String)
            SetValue(Icone_CorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Icone_Tamanho", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Icone_Tamanho As String
        Get
            Return CStr(GetValue(Icone_TamanhoProperty))
        End Get
        Set(value As String)
            SetValue(Icone_TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_TipoProperty As DependencyProperty = DependencyProperty.Register("Icone_Tipo", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Icone_Tipo As String
        Get
            Return CStr(GetValue(Icone_TipoProperty))
        End Get
        Set(value As String)
            SetValue(Icone_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Centro_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Centro_Visibility", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Centro_Visibility As Visibility
        Get
            Return CType(GetValue(Centro_VisibilityProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Centro_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Tela_AnteriorProperty As DependencyProperty = DependencyProperty.Register("Foco_Tela_Anterior", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Foco_Tela_Anterior As Object
        Get
            Return GetValue(Foco_Tela_AnteriorProperty)
        End Get
        Set(value As Object)
            SetValue(Foco_Tela_AnteriorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Tela_PosteriorProperty As DependencyProperty = DependencyProperty.Register("Foco_Tela_Posterior", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Foco_Tela_Posterior As Object
        Get
            Return GetValue(Foco_Tela_PosteriorProperty)
        End Get
        Set(value As Object)
            SetValue(Foco_Tela_PosteriorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Botao_IncluirProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botao_Incluir", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Exibir_Botao_Incluir As Boolean
        Get
            Return CBool(GetValue(Exibir_Botao_IncluirProperty))
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Botao_IncluirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Botao_EditarProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botao_Editar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Exibir_Botao_Editar As Boolean
        Get
            Return CBool(GetValue(Exibir_Botao_EditarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Botao_EditarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Botao_PesquisarProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botao_Pesquisar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Exibir_Botao_Pesquisar As Boolean
        Get
            Return CBool(GetValue(Exibir_Botao_PesquisarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Botao_PesquisarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Botao_ExcluirProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botao_Excluir", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Exibir_Botao_Excluir As Boolean
        Get
            Return CBool(GetValue(Exibir_Botao_ExcluirProperty))
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Botao_ExcluirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Botao_DesfazerProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botao_Desfazer", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Exibir_Botao_Desfazer As Boolean
        Get
            Return CBool(GetValue(Exibir_Botao_DesfazerProperty))
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Botao_DesfazerProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Botao_RefreshProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botao_Refresh", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Exibir_Botao_Refresh As Boolean
        Get
            Return CBool(GetValue(Exibir_Botao_RefreshProperty))
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Botao_RefreshProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoTelaProperty As DependencyProperty = DependencyProperty.Register("TipoTela", GetType(String), GetType(JaltaRioCabecalho))
    Public Property TipoTela As String
        Get
            Return CStr(GetValue(TipoTelaProperty))
        End Get
        Set(value As String)
            SetValue(TipoTelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowContextMenuProperty As DependencyProperty = DependencyProperty.Register("ShowContextMenu", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property ShowContextMenu As Boolean
        Get
            Return CBool(GetValue(ShowContextMenuProperty))
        End Get
        Set(value As Boolean)
            SetValue(ShowContextMenuProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloAlinhamentoProperty As DependencyProperty = DependencyProperty.Register("TituloAlinhamento", GetType(HorizontalAlignment), GetType(JaltaRioCabecalho), New PropertyMetadata(HorizontalAlignment.Left))
    Public Property TituloAlinhamento As HorizontalAlignment
        Get
            Return CType(GetValue(TituloAlinhamentoProperty), HorizontalAlignment)
        End Get
        Set(value As HorizontalAlignment)
            SetValue(TituloAlinhamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextBlockStyleProperty As DependencyProperty = DependencyProperty.Register("TextBlockStyle", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property TextBlockStyle As Object
        Get
            Return GetValue(TextBlockStyleProperty)
        End Get
        Set(value As Object)
            SetValue(TextBlockStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Imagem_GrandeProperty As DependencyProperty = DependencyProperty.Register("Imagem_Grande", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Imagem_Grande As Object
        Get
            Return GetValue(Imagem_GrandeProperty)
        End Get
        Set(value As Object)
            SetValue(Imagem_GrandeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Imagem_PequenaProperty As DependencyProperty = DependencyProperty.Register("Imagem_Pequena", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Imagem_Pequena As Object
        Get
            Return GetValue(Imagem_PequenaProperty)
        End Get
        Set(value As Object)
            SetValue(Imagem_PequenaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LocalProperty As DependencyProperty = DependencyProperty.Register("Local", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Local As String
        Get
            Return CStr(GetValue(LocalProperty))
        End Get
        Set(value As String)
            SetValue(LocalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Salvar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Salvar_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Salvar_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Salvar_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Salvar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Configurar_Tela_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Configurar_Tela_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Configurar_Tela_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Configurar_Tela_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Configurar_Tela_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Chamar_HistoricoProperty As DependencyProperty = DependencyProperty.Register("Chamar_Historico", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Chamar_Historico As String
        Get
            Return CStr(GetValue(Chamar_HistoricoProperty))
        End Get
        Set(value As String)
            SetValue(Chamar_HistoricoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Chamou_TelaProperty As DependencyProperty = DependencyProperty.Register("Chamou_Tela", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Chamou_Tela As Object
        Get
            Return GetValue(Chamou_TelaProperty)
        End Get
        Set(value As Object)
            SetValue(Chamou_TelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Modificar_DataContextProperty As DependencyProperty = DependencyProperty.Register("Modificar_DataContext", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Modificar_DataContext As Boolean
        Get
            Return CBool(GetValue(Modificar_DataContextProperty))
        End Get
        Set(value As Boolean)
            SetValue(Modificar_DataContextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_ModuloProperty As DependencyProperty = DependencyProperty.Register("Icone_Modulo", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Icone_Modulo As Object
        Get
            Return GetValue(Icone_ModuloProperty)
        End Get
        Set(value As Object)
            SetValue(Icone_ModuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_AuxiliarProperty As DependencyProperty = DependencyProperty.Register("Tela_Auxiliar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Tela_Auxiliar As Boolean
        Get
            Return CBool(GetValue(Tela_AuxiliarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Tela_AuxiliarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Escala_BotoesProperty As DependencyProperty = DependencyProperty.Register("Escala_Botoes", GetType(Double), GetType(JaltaRioCabecalho), New PropertyMetadata(1.0))
    Public Property Escala_Botoes As Double
        Get
            Return CDbl(GetValue(Escala_BotoesProperty))
        End Get
        Set(value As Double)
            SetValue(Escala_BotoesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Botao_ExcluirProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Botao_Excluir", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Mostrar_Botao_Excluir As String
        Get
            Return CStr(GetValue(Mostrar_Botao_ExcluirProperty))
        End Get
        Set(value As String)
            SetValue(Mostrar_Botao_ExcluirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Botao_AtualizarProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Botao_Atualizar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Mostrar_Botao_Atualizar As String
        Get
            Return CStr(GetValue(Mostrar_Botao_AtualizarProperty))
        End Get
        Set(value As String)
            SetValue(Mostrar_Botao_AtualizarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Fechar_DelegateProperty As DependencyProperty = DependencyProperty.Register("Botao_Fechar_Delegate", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Botao_Fechar_Delegate As Boolean
        Get
            Return CBool(GetValue(Botao_Fechar_DelegateProperty))
        End Get
        Set(value As Boolean)
            SetValue(Botao_Fechar_DelegateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CompletoAutoEncapsuladoProperty As DependencyProperty = DependencyProperty.Register("CompletoAutoEncapsulado", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property CompletoAutoEncapsulado As Boolean
        Get
            Return CBool(GetValue(CompletoAutoEncapsuladoProperty))
        End Get
        Set(value As Boolean)
            SetValue(CompletoAutoEncapsuladoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FixarProperty As DependencyProperty = DependencyProperty.Register("Fixar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Fixar As Boolean
        Get
            Return CBool(GetValue(FixarProperty))
        End Get
        Set(value As Boolean)
            SetValue(FixarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PreviaProperty As DependencyProperty = DependencyProperty.Register("Previa", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Previa As Boolean
        Get
            Return CBool(GetValue(PreviaProperty))
        End Get
        Set(value As Boolean)
            SetValue(PreviaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_BordaProperty As DependencyProperty = DependencyProperty.Register("Cor_Borda", GetType(Brush), GetType(JaltaRioCabecalho))
    Public Property Cor_Borda As Brush
        Get
            Return CType(GetValue(Cor_BordaProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(Cor_BordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PaginarProperty As DependencyProperty = DependencyProperty.Register("Paginar", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Paginar As Object
        Get
            Return GetValue(PaginarProperty)
        End Get
        Set(value As Object)
            SetValue(PaginarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Menu_Contextual_OpcoesProperty As DependencyProperty = DependencyProperty.Register("Menu_Contextual_Opcoes", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Menu_Contextual_Opcoes As Object
        Get
            Return GetValue(Menu_Contextual_OpcoesProperty)
        End Get
        Set(value As Object)
            SetValue(Menu_Contextual_OpcoesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AlteraOpacidadeProperty As DependencyProperty = DependencyProperty.Register("AlteraOpacidade", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property AlteraOpacidade As Boolean
        Get
            Return CBool(GetValue(AlteraOpacidadeProperty))
        End Get
        Set(value As Boolean)
            SetValue(AlteraOpacidadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EstiloProperty As DependencyProperty = DependencyProperty.Register("Estilo", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Estilo As String
        Get
            Return CStr(GetValue(EstiloProperty))
        End Get
        Set(value As String)
            SetValue(EstiloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SuspenderProperty As DependencyProperty = DependencyProperty.Register("Suspender", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Suspender As String
        Get
            Return CStr(GetValue(SuspenderProperty))
        End Get
        Set(value As String)
            SetValue(SuspenderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RestaurarProperty As DependencyProperty = DependencyProperty.Register("Restaurar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Restaurar As String
        Get
            Return CStr(GetValue(RestaurarProperty))
        End Get
        Set(value As String)
            SetValue(RestaurarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipFecharProperty As DependencyProperty = DependencyProperty.Register("ToolTipFechar", GetType(String), GetType(JaltaRioCabecalho))
    Public Property ToolTipFechar As String
        Get
            Return CStr(GetValue(ToolTipFecharProperty))
        End Get
        Set(value As String)
            SetValue(ToolTipFecharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipSuspenderProperty As DependencyProperty = DependencyProperty.Register("ToolTipSuspender", GetType(String), GetType(JaltaRioCabecalho))
    Public Property ToolTipSuspender As String
        Get
            Return CStr(GetValue(ToolTipSuspenderProperty))
        End Get
        Set(value As String)
            SetValue(ToolTipSuspenderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alternar_ApresentacaoProperty As DependencyProperty = DependencyProperty.Register("Alternar_Apresentacao", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Alternar_Apresentacao As Boolean
        Get
            Return CBool(GetValue(Alternar_ApresentacaoProperty))
        End Get
        Set(value As Boolean)
            SetValue(Alternar_ApresentacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Anterior_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Anterior_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Anterior_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Anterior_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Anterior_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Atualizar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Atualizar_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Atualizar_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Atualizar_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Atualizar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Duplicar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Duplicar_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Duplicar_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Duplicar_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Duplicar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Pesquisar_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Pesquisar_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Pesquisar_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Pesquisar_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Pesquisar_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Proximo_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Proximo_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Proximo_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Proximo_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Proximo_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Incluir_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Incluir_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Incluir_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Incluir_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Incluir_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_Excluir_VisivelProperty As DependencyProperty = DependencyProperty.Register("Botao_Excluir_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Botao_Excluir_Visivel As Visibility
        Get
            Return CType(GetValue(Botao_Excluir_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Botao_Excluir_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Categoria_CorProperty As DependencyProperty = DependencyProperty.Register("Categoria_Cor", GetType(String), GetType(JaltaRioCabecalho))
    Public Property Categoria_Cor As String
        Get
            Return CStr(GetValue(Categoria_CorProperty))
        End Get
        Set(value As String)
            SetValue(Categoria_CorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Visibilidade_Botao_NovoProperty As DependencyProperty = DependencyProperty.Register("Visibilidade_Botao_Novo", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Visibilidade_Botao_Novo As Boolean
        Get
            Return CBool(GetValue(Visibilidade_Botao_NovoProperty))
        End Get
        Set(value As Boolean)
            SetValue(Visibilidade_Botao_NovoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Visibilidade_Botao_SalvarProperty As DependencyProperty = DependencyProperty.Register("Visibilidade_Botao_Salvar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Visibilidade_Botao_Salvar As Boolean
        Get
            Return CBool(GetValue(Visibilidade_Botao_SalvarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Visibilidade_Botao_SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Visibilidade_Botao_CancelarProperty As DependencyProperty = DependencyProperty.Register("Visibilidade_Botao_Cancelar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Visibilidade_Botao_Cancelar As Boolean
        Get
            Return CBool(GetValue(Visibilidade_Botao_CancelarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Visibilidade_Botao_CancelarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Visibilidade_Botao_BuscarProperty As DependencyProperty = DependencyProperty.Register("Visibilidade_Botao_Buscar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Visibilidade_Botao_Buscar As Boolean
        Get
            Return CBool(GetValue(Visibilidade_Botao_BuscarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Visibilidade_Botao_BuscarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilita_Botao_ExcluirProperty As DependencyProperty = DependencyProperty.Register("Habilita_Botao_Excluir", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Habilita_Botao_Excluir As Boolean
        Get
            Return CBool(GetValue(Habilita_Botao_ExcluirProperty))
        End Get
        Set(value As Boolean)
            SetValue(Habilita_Botao_ExcluirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilita_Botao_AnteriorProperty As DependencyProperty = DependencyProperty.Register("Habilita_Botao_Anterior", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Habilita_Botao_Anterior As Boolean
        Get
            Return CBool(GetValue(Habilita_Botao_AnteriorProperty))
        End Get
        Set(value As Boolean)
            SetValue(Habilita_Botao_AnteriorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilita_Botao_ProximoProperty As DependencyProperty = DependencyProperty.Register("Habilita_Botao_Proximo", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(True))
    Public Property Habilita_Botao_Proximo As Boolean
        Get
            Return CBool(GetValue(Habilita_Botao_ProximoProperty))
        End Get
        Set(value As Boolean)
            SetValue(Habilita_Botao_ProximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Abas_VisivelProperty As DependencyProperty = DependencyProperty.Register("Abas_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Abas_Visivel As Visibility
        Get
            Return CType(GetValue(Abas_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Abas_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_VisivelProperty As DependencyProperty = DependencyProperty.Register("Icone_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Icone_Visivel As Visibility
        Get
            Return CType(GetValue(Icone_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Icone_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Barra_Menu_VisivelProperty As DependencyProperty = DependencyProperty.Register("Barra_Menu_Visivel", GetType(Visibility), GetType(JaltaRioCabecalho), New PropertyMetadata(Visibility.Visible))
    Public Property Barra_Menu_Visivel As Visibility
        Get
            Return CType(GetValue(Barra_Menu_VisivelProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Barra_Menu_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Auto_LogarProperty As DependencyProperty = DependencyProperty.Register("Auto_Logar", GetType(Boolean), GetType(JaltaRioCabecalho), New PropertyMetadata(False))
    Public Property Auto_Logar As Boolean
        Get
            Return CBool(GetValue(Auto_LogarProperty))
        End Get
        Set(value As Boolean)
            SetValue(Auto_LogarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IDProperty As DependencyProperty = DependencyProperty.Register("ID", GetType(String), GetType(JaltaRioCabecalho))
    Public Property ID As String
        Get
            Return CStr(GetValue(IDProperty))
        End Get
        Set(value As String)
            SetValue(IDProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Header_IconeProperty As DependencyProperty = DependencyProperty.Register("Header_Icone", GetType(Object), GetType(JaltaRioCabecalho))
    Public Property Header_Icone As Object
        Get
            Return GetValue(Header_IconeProperty)
        End Get
        Set(value As Object)
            SetValue(Header_IconeProperty, value)
        End Set
    End Property

#End Region

End Class

''' <summary>
''' The tabs of a screen (JaltaRioSliderItem), each holding a page (its UserControl). The selected page is shown in
''' the slider itself or, when Host is set, in that container. Pages given by type are created when first shown.
''' </summary>
<Markup.ContentProperty("Abas")>
Public Class JaltaRioSlider
    Inherits TabControl

    Public Sub New()
        AddHandler SelectionChanged, AddressOf Slider_SelectionChanged
    End Sub

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New JaltaRioSliderItem()
    End Function

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        Return TypeOf item Is TabItem
    End Function

    ''' <summary>
    ''' What the XAML writes inside the slider: its tabs, and the pages placed straight in it, each put at once in a tab of
    ''' its own (the container WPF would make only when the slider is laid out), so that it is found before as after.
    ''' </summary>
    Public ReadOnly Property Abas As IList = New Lista_Abas(Me)

    Private Class Lista_Abas
        Inherits ObjectModel.Collection(Of Object)
        Private ReadOnly Slider As JaltaRioSlider
        Public Sub New(Slider As JaltaRioSlider)
            Me.Slider = Slider
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            MyBase.InsertItem(index, item)
            Slider.Items.Add(If(TypeOf item Is TabItem, item, New JaltaRioSliderItem With {.UserControl = item}))
        End Sub
    End Class

    ''' <summary>The tabs of the slider.</summary>
    Private ReadOnly Iterator Property Itens As IEnumerable(Of JaltaRioSliderItem)
        Get
            For Each Item In Items
                Dim Aba = TryCast(If(TryCast(Item, JaltaRioSliderItem), ItemContainerGenerator.ContainerFromItem(Item)), JaltaRioSliderItem)
                If Aba IsNot Nothing Then Yield Aba
            Next
        End Get
    End Property

#Region "Finding pages"

    ''' <summary>The tab of the page of type T (or of the given page).</summary>
    Public Function Retorna_Item(Of T)(Optional UserControl As T = Nothing) As JaltaRioSliderItem
        If UserControl IsNot Nothing Then Return Localiza_Item(UserControl)
        Return Itens.FirstOrDefault(Function(Aba) Aba.E_Do_Tipo(GetType(T)))
    End Function

    ''' <summary>The page of type T (created if it was given by type and not shown yet).</summary>
    Public Function Retorna_UserControl(Of T)() As T
        Dim Aba = Retorna_Item(Of T)()
        If Aba Is Nothing Then Return Nothing
        Return CType(CObj(Aba.Pagina()), T)
    End Function

    ''' <summary>The tab whose page is Alvo or holds Alvo.</summary>
    Private Function Localiza_Item(Alvo As Object) As JaltaRioSliderItem
        If Alvo Is Nothing Then Return Nothing
        If TypeOf Alvo Is JaltaRioSliderItem Then Return DirectCast(Alvo, JaltaRioSliderItem)
        Dim Aba = Itens.FirstOrDefault(Function(a) a.UserControl Is Alvo OrElse a.Content Is Alvo)
        If Aba IsNot Nothing Then Return Aba
        Dim Elemento = TryCast(Alvo, DependencyObject)
        Do While Elemento IsNot Nothing
            Dim Atual = Elemento
            Aba = Itens.FirstOrDefault(Function(a) a.UserControl Is Atual)
            If Aba IsNot Nothing Then Return Aba
            Elemento = If(VisualTreeHelper.GetParent(Elemento), LogicalTreeHelper.GetParent(Elemento))
        Loop
        Return Nothing
    End Function

#End Region

#Region "Selecting"

    ''' <summary>Shows the page of type T (or the given page) and then focuses Foco.</summary>
    Public Sub Seleciona_UserControl(Of T)(Optional UserControl As T = Nothing, Optional Foco As Object = Nothing)
        If UserControl IsNot Nothing Then
            Seleciona_UserControl(CObj(UserControl), Foco)
        Else
            Selecionar(Retorna_Item(Of T)(), Foco)
        End If
    End Sub

    ''' <summary>Shows the page that is (or holds) UserControl and then focuses Foco.</summary>
    Public Sub Seleciona_UserControl(UserControl As Object, Optional Foco As Object = Nothing)
        Dim Aba = Localiza_Item(UserControl)
        If Aba Is Nothing Then Aba = Localiza_Item(Foco)
        If Foco Is Nothing AndAlso Aba IsNot Nothing AndAlso Aba.UserControl IsNot UserControl Then Foco = UserControl
        Selecionar(Aba, Foco)
    End Sub

    Private Sub Selecionar(Aba As JaltaRioSliderItem, Foco As Object)
        If Aba IsNot Nothing Then
            Aba.IsEnabled = True
            Aba.IsSelected = True
        End If
        Focar(Foco)
    End Sub

    ''' <summary>Selects the first tab that can be used.</summary>
    Public Sub Seleciona_Primeiro_Disponivel()
        Dim Aba = Itens.FirstOrDefault(Function(a) a.IsEnabled AndAlso a.Visibility = Visibility.Visible)
        If Aba IsNot Nothing Then Aba.IsSelected = True
    End Sub

    ''' <summary>Selects the next tab that can be used.</summary>
    Public Sub Proximo()
        Dim Lista = Itens.ToList()
        For i = SelectedIndex + 1 To Lista.Count - 1
            If Lista(i).IsEnabled AndAlso Lista(i).Visibility = Visibility.Visible Then
                Lista(i).IsSelected = True
                Return
            End If
        Next
    End Sub

    ''' <summary>Enables or disables every tab but the one of page Exceto, which stays enabled.</summary>
    Public Sub Habilita_Desabilita_Items(Habilitar As Boolean, Optional Exceto As Object = Nothing)
        Dim Aba_Exceto = Localiza_Item(Exceto)
        For Each Aba In Itens
            Aba.IsEnabled = Habilitar OrElse Aba Is Aba_Exceto
        Next
    End Sub

    ''' <summary>Enables or disables every tab but the one of the page of type T, which stays enabled.</summary>
    Public Sub Habilita_Desabilita_Items(Of T)(Habilitar As Boolean, Optional Exceto As T = Nothing)
        Dim Aba_Exceto = If(Exceto IsNot Nothing, Localiza_Item(Exceto), Retorna_Item(Of T)())
        For Each Aba In Itens
            Aba.IsEnabled = Habilitar OrElse Aba Is Aba_Exceto
        Next
    End Sub

    Private Sub Focar(Foco As Object)
        Dim Elemento = TryCast(Foco, UIElement)
        If Elemento Is Nothing Then Return
        Dispatcher.BeginInvoke(Sub() Elemento.Focus(), Threading.DispatcherPriority.Input)
    End Sub

    Private Sub Slider_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If e.OriginalSource IsNot Me Then Return
        Dim Aba = TryCast(If(TryCast(SelectedItem, JaltaRioSliderItem), ItemContainerGenerator.ContainerFromItem(SelectedItem)), JaltaRioSliderItem)
        If Aba IsNot Nothing Then Mostrar_Pagina(Aba)
        If Objeto_Foco IsNot Nothing Then
            Focar(Objeto_Foco)
            Objeto_Foco = Nothing
        End If
    End Sub

    ''' <summary>Puts the page of the tab on screen: in Host when there is one, in the tab otherwise.</summary>
    Private Sub Mostrar_Pagina(Aba As JaltaRioSliderItem)
        Dim Pagina = Aba.Pagina()
        If Host Is Nothing OrElse Pagina Is Nothing Then Return
        If Aba.Content Is Pagina Then Aba.Content = Nothing
        Dim Pai = TryCast(LogicalTreeHelper.GetParent(Pagina), Panel)
        If Pai IsNot Nothing AndAlso Pai IsNot Host Then Pai.Children.Remove(Pagina)
        If TypeOf Host Is Panel Then
            Dim Painel = DirectCast(Host, Panel)
            For Each Outra In Itens.Select(Function(a) a.UserControl).OfType(Of UIElement)()
                If Outra IsNot Pagina AndAlso Painel.Children.Contains(Outra) Then Painel.Children.Remove(Outra)
            Next
            If Not Painel.Children.Contains(Pagina) Then Painel.Children.Add(Pagina)
        ElseIf TypeOf Host Is ContentControl Then
            DirectCast(Host, ContentControl).Content = Pagina
        ElseIf TypeOf Host Is Decorator Then
            DirectCast(Host, Decorator).Child = Pagina
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is Direcao_SliderProperty Then
            TabStripPlacement = If(Direcao_Slider = Orientation.Vertical, Dock.Left, Dock.Top)
        ElseIf e.Property Is HostProperty AndAlso SelectedItem IsNot Nothing Then
            ' A tab selected before its host was known (Selecionada in XAML) shows its page once the host comes.
            Dim Aba = TryCast(If(TryCast(SelectedItem, JaltaRioSliderItem), ItemContainerGenerator.ContainerFromItem(SelectedItem)), JaltaRioSliderItem)
            If Aba IsNot Nothing Then Mostrar_Pagina(Aba)
        ElseIf e.Property Is TabNavigationProperty Then
            KeyboardNavigation.SetTabNavigation(Me, TabNavigation)
        ElseIf e.Property Is MostrarCabecalhoProperty OrElse e.Property Is Display_Menu_LateralProperty Then
            For Each Aba In Itens
                Aba.Visibility = If(MostrarCabecalho AndAlso Display_Menu_Lateral, Visibility.Visible, Visibility.Collapsed)
            Next
        End If
    End Sub

#End Region

#Region "Properties"

    ''' <summary>FontSize as one screen spells it in its XAML.</summary>
    Public Shadows Property Fontsize As Double
        Get
            Return MyBase.FontSize
        End Get
        Set(value As Double)
            MyBase.FontSize = value
        End Set
    End Property

    ''' <summary>The template of the tabs themselves (a ContentControl template showing the tab's caption), as one screen gives it.</summary>
    Public Shadows Property ItemTemplate As ControlTemplate

    Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
        MyBase.PrepareContainerForItemOverride(element, item)
        If ItemTemplate IsNot Nothing AndAlso TypeOf element Is Control Then DirectCast(element, Control).Template = ItemTemplate
    End Sub

    Public Shared ReadOnly HostProperty As DependencyProperty = DependencyProperty.Register("Host", GetType(Object), GetType(JaltaRioSlider))
    Public Property Host As Object
        Get
            Return GetValue(HostProperty)
        End Get
        Set(value As Object)
            SetValue(HostProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Objeto_FocoProperty As DependencyProperty = DependencyProperty.Register("Objeto_Foco", GetType(Object), GetType(JaltaRioSlider))
    Public Property Objeto_Foco As Object
        Get
            Return GetValue(Objeto_FocoProperty)
        End Get
        Set(value As Object)
            SetValue(Objeto_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CornerRadiusProperty As DependencyProperty = DependencyProperty.Register("CornerRadius", GetType(CornerRadius), GetType(JaltaRioSlider))
    Public Property CornerRadius As CornerRadius
        Get
            Return CType(GetValue(CornerRadiusProperty), CornerRadius)
        End Get
        Set(value As CornerRadius)
            SetValue(CornerRadiusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ContentProperty As DependencyProperty = DependencyProperty.Register("Content", GetType(Object), GetType(JaltaRioSlider))
    Public Property Content As Object
        Get
            Return GetValue(ContentProperty)
        End Get
        Set(value As Object)
            SetValue(ContentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BackgroundSelecaoProperty As DependencyProperty = DependencyProperty.Register("BackgroundSelecao", GetType(Brush), GetType(JaltaRioSlider))
    Public Property BackgroundSelecao As Brush
        Get
            Return CType(GetValue(BackgroundSelecaoProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(BackgroundSelecaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanDragProperty As DependencyProperty = DependencyProperty.Register("CanDrag", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(True))
    Public Property CanDrag As Boolean
        Get
            Return CBool(GetValue(CanDragProperty))
        End Get
        Set(value As Boolean)
            SetValue(CanDragProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostrarCabecalhoProperty As DependencyProperty = DependencyProperty.Register("MostrarCabecalho", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(True))
    Public Property MostrarCabecalho As Boolean
        Get
            Return CBool(GetValue(MostrarCabecalhoProperty))
        End Get
        Set(value As Boolean)
            SetValue(MostrarCabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ButtonStyleProperty As DependencyProperty = DependencyProperty.Register("ButtonStyle", GetType(String), GetType(JaltaRioSlider))
    Public Property ButtonStyle As String
        Get
            Return CStr(GetValue(ButtonStyleProperty))
        End Get
        Set(value As String)
            SetValue(ButtonStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabNavigationProperty As DependencyProperty = DependencyProperty.Register("TabNavigation", GetType(KeyboardNavigationMode), GetType(JaltaRioSlider), New PropertyMetadata(KeyboardNavigationMode.Continue))
    Public Property TabNavigation As KeyboardNavigationMode
        Get
            Return CType(GetValue(TabNavigationProperty), KeyboardNavigationMode)
        End Get
        Set(value As KeyboardNavigationMode)
            SetValue(TabNavigationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Direcao_SliderProperty As DependencyProperty = DependencyProperty.Register("Direcao_Slider", GetType(Orientation), GetType(JaltaRioSlider), New PropertyMetadata(Orientation.Horizontal))
    Public Property Direcao_Slider As Orientation
        Get
            Return CType(GetValue(Direcao_SliderProperty), Orientation)
        End Get
        Set(value As Orientation)
            SetValue(Direcao_SliderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowsNavigationUIProperty As DependencyProperty = DependencyProperty.Register("ShowsNavigationUI", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(True))
    Public Property ShowsNavigationUI As Boolean
        Get
            Return CBool(GetValue(ShowsNavigationUIProperty))
        End Get
        Set(value As Boolean)
            SetValue(ShowsNavigationUIProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PagePropertyNameProperty As DependencyProperty = DependencyProperty.Register("PagePropertyName", GetType(String), GetType(JaltaRioSlider))
    Public Property PagePropertyName As String
        Get
            Return CStr(GetValue(PagePropertyNameProperty))
        End Get
        Set(value As String)
            SetValue(PagePropertyNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemClickedProperty As DependencyProperty = DependencyProperty.Register("ItemClicked", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(False))
    Public Property ItemClicked As Boolean
        Get
            Return CBool(GetValue(ItemClickedProperty))
        End Get
        Set(value As Boolean)
            SetValue(ItemClickedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Margem_FechadoProperty As DependencyProperty = DependencyProperty.Register("Margem_Fechado", GetType(Double), GetType(JaltaRioSlider), New PropertyMetadata(0.0))
    Public Property Margem_Fechado As Double
        Get
            Return CDbl(GetValue(Margem_FechadoProperty))
        End Get
        Set(value As Double)
            SetValue(Margem_FechadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Margem_AbertoProperty As DependencyProperty = DependencyProperty.Register("Margem_Aberto", GetType(Double), GetType(JaltaRioSlider), New PropertyMetadata(0.0))
    Public Property Margem_Aberto As Double
        Get
            Return CDbl(GetValue(Margem_AbertoProperty))
        End Get
        Set(value As Double)
            SetValue(Margem_AbertoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanFloatProperty As DependencyProperty = DependencyProperty.Register("CanFloat", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(True))
    Public Property CanFloat As Boolean
        Get
            Return CBool(GetValue(CanFloatProperty))
        End Get
        Set(value As Boolean)
            SetValue(CanFloatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanResizeProperty As DependencyProperty = DependencyProperty.Register("CanResize", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(True))
    Public Property CanResize As Boolean
        Get
            Return CBool(GetValue(CanResizeProperty))
        End Get
        Set(value As Boolean)
            SetValue(CanResizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescreveCabecalhoProperty As DependencyProperty = DependencyProperty.Register("DescreveCabecalho", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(False))
    Public Property DescreveCabecalho As Boolean
        Get
            Return CBool(GetValue(DescreveCabecalhoProperty))
        End Get
        Set(value As Boolean)
            SetValue(DescreveCabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AutoEncapsulamentoProperty As DependencyProperty = DependencyProperty.Register("AutoEncapsulamento", GetType(String), GetType(JaltaRioSlider))
    Public Property AutoEncapsulamento As String
        Get
            Return CStr(GetValue(AutoEncapsulamentoProperty))
        End Get
        Set(value As String)
            SetValue(AutoEncapsulamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbaCabecalhoVerticalProperty As DependencyProperty = DependencyProperty.Register("AbaCabecalhoVertical", GetType(VerticalAlignment), GetType(JaltaRioSlider), New PropertyMetadata(VerticalAlignment.Top))
    Public Property AbaCabecalhoVertical As VerticalAlignment
        Get
            Return CType(GetValue(AbaCabecalhoVerticalProperty), VerticalAlignment)
        End Get
        Set(value As VerticalAlignment)
            SetValue(AbaCabecalhoVerticalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbaHorizontalAlignmentProperty As DependencyProperty = DependencyProperty.Register("AbaHorizontalAlignment", GetType(HorizontalAlignment), GetType(JaltaRioSlider), New PropertyMetadata(HorizontalAlignment.Left))
    Public Property AbaHorizontalAlignment As HorizontalAlignment
        Get
            Return CType(GetValue(AbaHorizontalAlignmentProperty), HorizontalAlignment)
        End Get
        Set(value As HorizontalAlignment)
            SetValue(AbaHorizontalAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VerticalTransitionProperty As DependencyProperty = DependencyProperty.Register("VerticalTransition", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(False))
    Public Property VerticalTransition As Boolean
        Get
            Return CBool(GetValue(VerticalTransitionProperty))
        End Get
        Set(value As Boolean)
            SetValue(VerticalTransitionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Root_MasterRowSpanProperty As DependencyProperty = DependencyProperty.Register("Root_MasterRowSpan", GetType(Integer), GetType(JaltaRioSlider), New PropertyMetadata(1))
    Public Property Root_MasterRowSpan As Integer
        Get
            Return CInt(GetValue(Root_MasterRowSpanProperty))
        End Get
        Set(value As Integer)
            SetValue(Root_MasterRowSpanProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Root_DelayProperty As DependencyProperty = DependencyProperty.Register("Root_Delay", GetType(Integer), GetType(JaltaRioSlider), New PropertyMetadata(0))
    Public Property Root_Delay As Integer
        Get
            Return CInt(GetValue(Root_DelayProperty))
        End Get
        Set(value As Integer)
            SetValue(Root_DelayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Root_BorderBrushProperty As DependencyProperty = DependencyProperty.Register("Root_BorderBrush", GetType(Brush), GetType(JaltaRioSlider))
    Public Property Root_BorderBrush As Brush
        Get
            Return CType(GetValue(Root_BorderBrushProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(Root_BorderBrushProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Root_BorderThicknessProperty As DependencyProperty = DependencyProperty.Register("Root_BorderThickness", GetType(Thickness), GetType(JaltaRioSlider))
    Public Property Root_BorderThickness As Thickness
        Get
            Return CType(GetValue(Root_BorderThicknessProperty), Thickness)
        End Get
        Set(value As Thickness)
            SetValue(Root_BorderThicknessProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Size_ChangeProperty As DependencyProperty = DependencyProperty.Register("Size_Change", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(False))
    Public Property Size_Change As Boolean
        Get
            Return CBool(GetValue(Size_ChangeProperty))
        End Get
        Set(value As Boolean)
            SetValue(Size_ChangeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Display_Menu_LateralProperty As DependencyProperty = DependencyProperty.Register("Display_Menu_Lateral", GetType(Boolean), GetType(JaltaRioSlider), New PropertyMetadata(True))
    Public Property Display_Menu_Lateral As Boolean
        Get
            Return CBool(GetValue(Display_Menu_LateralProperty))
        End Get
        Set(value As Boolean)
            SetValue(Display_Menu_LateralProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BackColor_MenuProperty As DependencyProperty = DependencyProperty.Register("BackColor_Menu", GetType(Brush), GetType(JaltaRioSlider))
    Public Property BackColor_Menu As Brush
        Get
            Return CType(GetValue(BackColor_MenuProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(BackColor_MenuProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BorderColor_MenuProperty As DependencyProperty = DependencyProperty.Register("BorderColor_Menu", GetType(Brush), GetType(JaltaRioSlider))
    Public Property BorderColor_Menu As Brush
        Get
            Return CType(GetValue(BorderColor_MenuProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(BorderColor_MenuProperty, value)
        End Set
    End Property

    ''' <summary>The tabs, when a screen lists them under Pages.</summary>
    Public ReadOnly Property Pages As ItemCollection
        Get
            Return Items
        End Get
    End Property

#End Region

End Class

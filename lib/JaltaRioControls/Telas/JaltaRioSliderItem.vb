''' <summary>
''' A tab of a JaltaRioSlider. Its page is UserControl (or View, or the element written inside it, or, given by type in UserControl_Type, created the first time
''' it is shown); its caption is Header, also settable as Titulo, Title, Caption, Text, TituloCabecalho, Cabecalho or DisplayName.
''' </summary>
Public Class JaltaRioSliderItem
    Inherits TabItem

    ''' <summary>The page of the tab, created from its type when needed.</summary>
    Friend Function Pagina() As Object
        If UserControl Is Nothing AndAlso TypeOf Content Is UIElement Then UserControl = Content
        If TypeOf UserControl Is String Then
            Dim Tipo_Nomeado = Tipo_Da_Pagina(CStr(UserControl))
            If Tipo_Nomeado IsNot Nothing Then UserControl = Activator.CreateInstance(Tipo_Nomeado)
        End If
        If UserControl Is Nothing Then
            Dim Tipo = If(UserControl_Type, UserControlType)
            If Tipo IsNot Nothing Then UserControl = Activator.CreateInstance(Tipo)
        End If
        Return UserControl
    End Function

    ''' <summary>The page class a tab names in XAML by its name (UserControl="UC_..."), among the loaded assemblies.</summary>
    Private Shared Function Tipo_Da_Pagina(Nome As String) As Type
        For Each Montagem In AppDomain.CurrentDomain.GetAssemblies().Where(Function(A) Not A.IsDynamic)
            Dim Tipos As Type()
            Try
                Tipos = Montagem.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                Tipos = ex.Types.Where(Function(T) T IsNot Nothing).ToArray()
            End Try
            Dim Tipo = Tipos.FirstOrDefault(Function(T) T.Name = Nome AndAlso GetType(UIElement).IsAssignableFrom(T) AndAlso Not T.IsAbstract)
            If Tipo IsNot Nothing Then Return Tipo
        Next
        Return Nothing
    End Function

    Friend Function E_Do_Tipo(Tipo As Type) As Boolean
        If TypeOf UserControl Is String Then Return Tipo.Name = CStr(UserControl)
        If UserControl IsNot Nothing Then Return Tipo.IsInstanceOfType(UserControl)
        If TypeOf Content Is UIElement Then Return Tipo.IsInstanceOfType(Content)
        Dim Tipo_Pagina = If(UserControl_Type, UserControlType)
        Return Tipo_Pagina IsNot Nothing AndAlso Tipo.IsAssignableFrom(Tipo_Pagina)
    End Function

    Private Shared Sub Titulo_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, JaltaRioSliderItem).Header = e.NewValue
    End Sub

    Private Shared Sub Pagina_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Aba = DirectCast(d, JaltaRioSliderItem)
        If e.Property Is UserControlProperty Then
            If Aba.Content Is Nothing OrElse Aba.Content Is e.OldValue Then Aba.Content = e.NewValue
        ElseIf Aba.IsSelected Then
            Aba.Pagina()
        End If
    End Sub

    Protected Overrides Sub OnSelected(e As RoutedEventArgs)
        Pagina()
        MyBase.OnSelected(e)
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ConteudoProperty AndAlso UserControl Is Nothing Then
            Content = e.NewValue
        ElseIf e.Property Is ViewProperty Then
            UserControl = e.NewValue
        ElseIf e.Property Is Tab_WidthProperty Then
            Width = Tab_Width
        ElseIf e.Property Is SelecionadaProperty Then
            IsSelected = Selecionada
        End If
    End Sub

    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(Object), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Titulo As Object
        Get
            Return GetValue(TituloProperty)
        End Get
        Set(value As Object)
            SetValue(TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(Object), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Title As Object
        Get
            Return GetValue(TitleProperty)
        End Get
        Set(value As Object)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(Object), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Caption As Object
        Get
            Return GetValue(CaptionProperty)
        End Get
        Set(value As Object)
            SetValue(CaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(Object), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Text As Object
        Get
            Return GetValue(TextProperty)
        End Get
        Set(value As Object)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloCabecalhoProperty As DependencyProperty = DependencyProperty.Register("TituloCabecalho", GetType(Object), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property TituloCabecalho As Object
        Get
            Return GetValue(TituloCabecalhoProperty)
        End Get
        Set(value As Object)
            SetValue(TituloCabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Cabecalho", GetType(Object), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property Cabecalho As Object
        Get
            Return GetValue(CabecalhoProperty)
        End Get
        Set(value As Object)
            SetValue(CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly UserControlProperty As DependencyProperty = DependencyProperty.Register("UserControl", GetType(Object), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Pagina_Alterada))
    Public Property UserControl As Object
        Get
            Return GetValue(UserControlProperty)
        End Get
        Set(value As Object)
            SetValue(UserControlProperty, value)
        End Set
    End Property

    Public Shared ReadOnly UserControl_TypeProperty As DependencyProperty = DependencyProperty.Register("UserControl_Type", GetType(Type), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Pagina_Alterada))
    Public Property UserControl_Type As Type
        Get
            Return CType(GetValue(UserControl_TypeProperty), Type)
        End Get
        Set(value As Type)
            SetValue(UserControl_TypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly UserControlTypeProperty As DependencyProperty = DependencyProperty.Register("UserControlType", GetType(Type), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Pagina_Alterada))
    Public Property UserControlType As Type
        Get
            Return CType(GetValue(UserControlTypeProperty), Type)
        End Get
        Set(value As Type)
            SetValue(UserControlTypeProperty, value)
        End Set
    End Property
    Public Shared ReadOnly IconeProperty As DependencyProperty = DependencyProperty.Register("Icone", GetType(Object), GetType(JaltaRioSliderItem))
    Public Property Icone As Object
        Get
            Return GetValue(IconeProperty)
        End Get
        Set(value As Object)
            SetValue(IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IndiceProperty As DependencyProperty = DependencyProperty.Register("Indice", GetType(Object), GetType(JaltaRioSliderItem))
    Public Property Indice As Object
        Get
            Return GetValue(IndiceProperty)
        End Get
        Set(value As Object)
            SetValue(IndiceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LinkProperty As DependencyProperty = DependencyProperty.Register("Link", GetType(String), GetType(JaltaRioSliderItem))
    Public Property Link As String
        Get
            Return CStr(GetValue(LinkProperty))
        End Get
        Set(value As String)
            SetValue(LinkProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ConteudoProperty As DependencyProperty = DependencyProperty.Register("Conteudo", GetType(Object), GetType(JaltaRioSliderItem))
    Public Property Conteudo As Object
        Get
            Return GetValue(ConteudoProperty)
        End Get
        Set(value As Object)
            SetValue(ConteudoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescricaoProperty As DependencyProperty = DependencyProperty.Register("Descricao", GetType(String), GetType(JaltaRioSliderItem))
    Public Property Descricao As String
        Get
            Return CStr(GetValue(DescricaoProperty))
        End Get
        Set(value As String)
            SetValue(DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tab_WidthProperty As DependencyProperty = DependencyProperty.Register("Tab_Width", GetType(Double), GetType(JaltaRioSliderItem), New PropertyMetadata(Double.NaN))
    Public Property Tab_Width As Double
        Get
            Return CDbl(GetValue(Tab_WidthProperty))
        End Get
        Set(value As Double)
            SetValue(Tab_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tab_Header_FontSizeProperty As DependencyProperty = DependencyProperty.Register("Tab_Header_FontSize", GetType(Double), GetType(JaltaRioSliderItem), New PropertyMetadata(12.0))
    Public Property Tab_Header_FontSize As Double
        Get
            Return CDbl(GetValue(Tab_Header_FontSizeProperty))
        End Get
        Set(value As Double)
            SetValue(Tab_Header_FontSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ano_Campo_RelacionadoProperty As DependencyProperty = DependencyProperty.Register("Ano_Campo_Relacionado", GetType(String), GetType(JaltaRioSliderItem))
    Public Property Ano_Campo_Relacionado As String
        Get
            Return CStr(GetValue(Ano_Campo_RelacionadoProperty))
        End Get
        Set(value As String)
            SetValue(Ano_Campo_RelacionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Descricao_Campo_RelacionadoProperty As DependencyProperty = DependencyProperty.Register("Descricao_Campo_Relacionado", GetType(String), GetType(JaltaRioSliderItem))
    Public Property Descricao_Campo_Relacionado As String
        Get
            Return CStr(GetValue(Descricao_Campo_RelacionadoProperty))
        End Get
        Set(value As String)
            SetValue(Descricao_Campo_RelacionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AddressProperty As DependencyProperty = DependencyProperty.Register("Address", GetType(String), GetType(JaltaRioSliderItem))
    Public Property Address As String
        Get
            Return CStr(GetValue(AddressProperty))
        End Get
        Set(value As String)
            SetValue(AddressProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PadreProperty As DependencyProperty = DependencyProperty.Register("Padre", GetType(Object), GetType(JaltaRioSliderItem))
    Public Property Padre As Object
        Get
            Return GetValue(PadreProperty)
        End Get
        Set(value As Object)
            SetValue(PadreProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_MinimoProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Minimo", GetType(Double), GetType(JaltaRioSliderItem), New PropertyMetadata(0.0))
    Public Property Tamanho_Minimo As Double
        Get
            Return CDbl(GetValue(Tamanho_MinimoProperty))
        End Get
        Set(value As Double)
            SetValue(Tamanho_MinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly UserControl_PersonalizadoProperty As DependencyProperty = DependencyProperty.Register("UserControl_Personalizado", GetType(Object), GetType(JaltaRioSliderItem))
    Public Property UserControl_Personalizado As Object
        Get
            Return GetValue(UserControl_PersonalizadoProperty)
        End Get
        Set(value As Object)
            SetValue(UserControl_PersonalizadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TelaProperty As DependencyProperty = DependencyProperty.Register("Tela", GetType(String), GetType(JaltaRioSliderItem))
    Public Property Tela As String
        Get
            Return CStr(GetValue(TelaProperty))
        End Get
        Set(value As String)
            SetValue(TelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_EscalaProperty As DependencyProperty = DependencyProperty.Register("Icone_Escala", GetType(Double), GetType(JaltaRioSliderItem), New PropertyMetadata(1.0))
    Public Property Icone_Escala As Double
        Get
            Return CDbl(GetValue(Icone_EscalaProperty))
        End Get
        Set(value As Double)
            SetValue(Icone_EscalaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelecionarProperty As DependencyProperty = DependencyProperty.Register("Selecionar", GetType(String), GetType(JaltaRioSliderItem))
    Public Property Selecionar As String
        Get
            Return CStr(GetValue(SelecionarProperty))
        End Get
        Set(value As String)
            SetValue(SelecionarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilitar_AlphaBlendProperty As DependencyProperty = DependencyProperty.Register("Habilitar_AlphaBlend", GetType(Boolean), GetType(JaltaRioSliderItem), New PropertyMetadata(True))
    Public Property Habilitar_AlphaBlend As Boolean
        Get
            Return CBool(GetValue(Habilitar_AlphaBlendProperty))
        End Get
        Set(value As Boolean)
            SetValue(Habilitar_AlphaBlendProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayNameProperty As DependencyProperty = DependencyProperty.Register("DisplayName", GetType(String), GetType(JaltaRioSliderItem), New PropertyMetadata(Nothing, AddressOf Titulo_Alterado))
    Public Property DisplayName As String
        Get
            Return CStr(GetValue(DisplayNameProperty))
        End Get
        Set(value As String)
            SetValue(DisplayNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelecionadaProperty As DependencyProperty = DependencyProperty.Register("Selecionada", GetType(Boolean), GetType(JaltaRioSliderItem), New PropertyMetadata(False))
    Public Property Selecionada As Boolean
        Get
            Return CBool(GetValue(SelecionadaProperty))
        End Get
        Set(value As Boolean)
            SetValue(SelecionadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ViewProperty As DependencyProperty = DependencyProperty.Register("View", GetType(Object), GetType(JaltaRioSliderItem))
    Public Property View As Object
        Get
            Return GetValue(ViewProperty)
        End Get
        Set(value As Object)
            SetValue(ViewProperty, value)
        End Set
    End Property

    ''' <summary>Raised when the tab is selected (the selector's Selected event).</summary>
    Public Custom Event Selected As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](Primitives.Selector.SelectedEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](Primitives.Selector.SelectedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            [RaiseEvent](e)
        End RaiseEvent
    End Event

End Class

Imports System.Windows.Controls.Primitives

''' <summary>
''' Campo de data: aceita a data digitada (com dia, mês ou ano completados pela data de hoje) ou
''' escolhida no calendário (Alt+seta para baixo, F4 ou o botão do modelo), guarda-a em
''' Data_Selecionada/SelectedDate e a mostra no formato dd/MM/yyyy; avisa a data inválida.
''' </summary>
Public Class JaltaRioDatePicker
    Inherits JaltaRioTextBox

    Private _Atualizando As Boolean
    Private WithEvents _Calendario As New Calendar
    Private ReadOnly _Popup As New Popup With {.StaysOpen = False, .Placement = PlacementMode.Bottom}
    Private _Botao As ButtonBase

    ''' <summary>Num campo de data, o Valor que as telas ligam é a data do campo.</summary>
    Shared Sub New()
        ValorProperty.OverrideMetadata(GetType(JaltaRioDatePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    End Sub

    Public Sub New()
        _Popup.Child = _Calendario
        _Popup.PlacementTarget = Me
        MaxLength = 10
    End Sub

    Public Shared ReadOnly Data_Selecionada_ChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Data_Selecionada_Changed", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(JaltaRioDatePicker))

    ''' <summary>A data do campo mudou.</summary>
    Public Custom Event Data_Selecionada_Changed As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](Data_Selecionada_ChangedEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](Data_Selecionada_ChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Shared ReadOnly Data_SelecionadaProperty As DependencyProperty = DependencyProperty.Register("Data_Selecionada", GetType(Date?), GetType(JaltaRioDatePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    Public Shared ReadOnly SelectedDateProperty As DependencyProperty = DependencyProperty.Register("SelectedDate", GetType(Date?), GetType(JaltaRioDatePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(Date?), GetType(JaltaRioDatePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    Public Shared ReadOnly SelectedDateFormatProperty As DependencyProperty = DependencyProperty.Register("SelectedDateFormat", GetType(DatePickerFormat), GetType(JaltaRioDatePicker), New PropertyMetadata(DatePickerFormat.Short, AddressOf Formato_Mudou))

    ''' <summary>Data do campo (Nothing quando em branco).</summary>
    Public Property Data_Selecionada As Date?
        Get
            Return CType(GetValue(Data_SelecionadaProperty), Date?)
        End Get
        Set(value As Date?)
            SetValue(Data_SelecionadaProperty, value)
        End Set
    End Property

    ''' <summary>A mesma data, com o nome do DatePicker do WPF.</summary>
    Public Property SelectedDate As Date?
        Get
            Return CType(GetValue(SelectedDateProperty), Date?)
        End Get
        Set(value As Date?)
            SetValue(SelectedDateProperty, value)
        End Set
    End Property

    ''' <summary>A mesma data, com o nome que parte das telas liga.</summary>
    Public Property Data As Date?
        Get
            Return CType(GetValue(DataProperty), Date?)
        End Get
        Set(value As Date?)
            SetValue(DataProperty, value)
        End Set
    End Property

    Public Property SelectedDateFormat As DatePickerFormat
        Get
            Return CType(GetValue(SelectedDateFormatProperty), DatePickerFormat)
        End Get
        Set(value As DatePickerFormat)
            SetValue(SelectedDateFormatProperty, value)
        End Set
    End Property

    Private Shared Sub Data_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioDatePicker = CType(d, JaltaRioDatePicker)
        Dim Nova As Date? = CType(e.NewValue, Date?)
        For Each Outra As DependencyProperty In {Data_SelecionadaProperty, SelectedDateProperty, DataProperty, Data_Init_DateProperty, Data_Final_DateProperty, ValorProperty, DateTimeProperty, DateBindingProperty}
            If Outra IsNot e.Property AndAlso Not Nullable.Equals(CType(Campo.GetValue(Outra), Date?), Nova) Then Campo.SetCurrentValue(Outra, Nova)
        Next
        If e.Property IsNot Data_SelecionadaProperty Then Return
        If Not Campo._Atualizando Then Campo.Mostrar_Data()
        Campo.RaiseEvent(New RoutedEventArgs(Data_Selecionada_ChangedEvent, Campo))
    End Sub

    Private Shared Sub Formato_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, JaltaRioDatePicker).Mostrar_Data()
    End Sub

    Private Sub Mostrar_Data()
        _Atualizando = True
        Try
            Text = Regras_Data.Formatar(Data_Selecionada, SelectedDateFormat = DatePickerFormat.Long)
        Finally
            _Atualizando = False
        End Try
    End Sub

    ''' <summary>Lê a data digitada no campo e a grava em Data_Selecionada; texto inválido mostra a mensagem.</summary>
    Public Sub Atualiza_Data()
        Dim Lida As Date? = Regras_Data.Converter(Text, Date.Today)
        If Not Lida.HasValue AndAlso Not String.IsNullOrWhiteSpace(Text) Then
            Mensagem_Erro = "Data inválida."
            Return
        End If
        _Atualizando = True
        Try
            Data_Selecionada = Lida
        Finally
            _Atualizando = False
        End Try
        Mostrar_Data()
    End Sub

    ''' <summary>A data do campo, lida do que está digitado.</summary>
    Public Function ObterValorData() As Date?
        Atualiza_Data()
        Return Data_Selecionada
    End Function

    ''' <summary>Abre o calendário do campo na data dele.</summary>
    Public Sub Abrir_Calendario()
        If IsReadOnly OrElse Not IsEnabled Then Return
        _Calendario.SelectedDate = Data_Selecionada
        _Calendario.DisplayDate = If(Data_Selecionada, Date.Today)
        _Popup.IsOpen = True
        _Calendario.Focus()
    End Sub

    Private Sub _Calendario_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs) Handles _Calendario.SelectedDatesChanged
        If Not _Popup.IsOpen Then Return
        Data_Selecionada = _Calendario.SelectedDate
        _Popup.IsOpen = False
        Focus()
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        If _Botao IsNot Nothing Then RemoveHandler _Botao.Click, AddressOf Botao_Click
        _Botao = TryCast(GetTemplateChild("PART_Botao_Calendario"), ButtonBase)
        If _Botao IsNot Nothing Then AddHandler _Botao.Click, AddressOf Botao_Click
    End Sub

    Private Sub Botao_Click(sender As Object, e As RoutedEventArgs)
        Abrir_Calendario()
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
        If e.Key = Key.F4 OrElse (e.SystemKey = Key.Down AndAlso Keyboard.Modifiers = ModifierKeys.Alt) Then
            e.Handled = True
            Abrir_Calendario()
            Return
        End If
        MyBase.OnPreviewKeyDown(e)
    End Sub

    Protected Overrides Sub OnPreviewTextInput(e As TextCompositionEventArgs)
        If Not String.IsNullOrEmpty(e.Text) AndAlso Not e.Text.All(Function(c) Char.IsDigit(c) OrElse c = "/"c) Then
            e.Handled = True
            Return
        End If
        MyBase.OnPreviewTextInput(e)
    End Sub

    Public Overrides Sub Sair_Do_Campo()
        MyBase.Sair_Do_Campo()
        If Not _Popup.IsKeyboardFocusWithin Then Atualiza_Data()
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Data_Init_DateProperty As DependencyProperty = DependencyProperty.Register("Data_Init_Date", GetType(Object), GetType(JaltaRioDatePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    Public Property Data_Init_Date As Object
        Get
            Return GetValue(Data_Init_DateProperty)
        End Get
        Set(value As Object)
            SetValue(Data_Init_DateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Data_Final_DateProperty As DependencyProperty = DependencyProperty.Register("Data_Final_Date", GetType(Object), GetType(JaltaRioDatePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    Public Property Data_Final_Date As Object
        Get
            Return GetValue(Data_Final_DateProperty)
        End Get
        Set(value As Object)
            SetValue(Data_Final_DateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_DiasProperty As DependencyProperty = DependencyProperty.Register("Mostra_Dias", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Mostra_Dias As Boolean
        Get
            Return CType(GetValue(Mostra_DiasProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostra_DiasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CultureProperty As DependencyProperty = DependencyProperty.Register("Culture", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Culture As String
        Get
            Return CType(GetValue(CultureProperty), String)
        End Get
        Set(value As String)
            SetValue(CultureProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataSelecionadaPropertyProperty As DependencyProperty = DependencyProperty.Register("DataSelecionadaProperty", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property DataSelecionadaProperty As Object
        Get
            Return GetValue(DataSelecionadaPropertyProperty)
        End Get
        Set(value As Object)
            SetValue(DataSelecionadaPropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoFlutuanteProperty As DependencyProperty = DependencyProperty.Register("TextoFlutuante", GetType(String), GetType(JaltaRioDatePicker))
    Public Property TextoFlutuante As String
        Get
            Return CType(GetValue(TextoFlutuanteProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoFlutuanteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsTodayHighlightedProperty As DependencyProperty = DependencyProperty.Register("IsTodayHighlighted", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property IsTodayHighlighted As Boolean
        Get
            Return CType(GetValue(IsTodayHighlightedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsTodayHighlightedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Data_TipoProperty As DependencyProperty = DependencyProperty.Register("Data_Tipo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Data_Tipo As String
        Get
            Return CType(GetValue(Data_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(Data_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NumDeDiasProperty As DependencyProperty = DependencyProperty.Register("NumDeDias", GetType(Integer), GetType(JaltaRioDatePicker))
    Public Property NumDeDias As Integer
        Get
            Return CType(GetValue(NumDeDiasProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(NumDeDiasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsIdealProperty As DependencyProperty = DependencyProperty.Register("IsIdeal", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property IsIdeal As Boolean
        Get
            Return CType(GetValue(IsIdealProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsIdealProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Is_ValidProperty As DependencyProperty = DependencyProperty.Register("Is_Valid", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Is_Valid As Boolean
        Get
            Return CType(GetValue(Is_ValidProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Is_ValidProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Minimum_DateProperty As DependencyProperty = DependencyProperty.Register("Minimum_Date", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Minimum_Date As Object
        Get
            Return GetValue(Minimum_DateProperty)
        End Get
        Set(value As Object)
            SetValue(Minimum_DateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Maximum_DateProperty As DependencyProperty = DependencyProperty.Register("Maximum_Date", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Maximum_Date As Object
        Get
            Return GetValue(Maximum_DateProperty)
        End Get
        Set(value As Object)
            SetValue(Maximum_DateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Breve_DescricaoProperty As DependencyProperty = DependencyProperty.Register("Breve_Descricao", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Breve_Descricao As String
        Get
            Return CType(GetValue(Breve_DescricaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Breve_DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AlinhamentoHorizontabreve_DescricaoProperty As DependencyProperty = DependencyProperty.Register("AlinhamentoHorizontabreve_Descricao", GetType(String), GetType(JaltaRioDatePicker))
    Public Property AlinhamentoHorizontabreve_Descricao As String
        Get
            Return CType(GetValue(AlinhamentoHorizontabreve_DescricaoProperty), String)
        End Get
        Set(value As String)
            SetValue(AlinhamentoHorizontabreve_DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Comprimento_Maximo_CampoProperty As DependencyProperty = DependencyProperty.Register("Comprimento_Maximo_Campo", GetType(Integer), GetType(JaltaRioDatePicker))
    Public Property Comprimento_Maximo_Campo As Integer
        Get
            Return CType(GetValue(Comprimento_Maximo_CampoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Comprimento_Maximo_CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DateSortProperty As DependencyProperty = DependencyProperty.Register("DateSort", GetType(String), GetType(JaltaRioDatePicker))
    Public Property DateSort As String
        Get
            Return CType(GetValue(DateSortProperty), String)
        End Get
        Set(value As String)
            SetValue(DateSortProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipNaoValidoProperty As DependencyProperty = DependencyProperty.Register("ToolTipNaoValido", GetType(String), GetType(JaltaRioDatePicker))
    Public Property ToolTipNaoValido As String
        Get
            Return CType(GetValue(ToolTipNaoValidoProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipNaoValidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipInicialProperty As DependencyProperty = DependencyProperty.Register("ToolTipInicial", GetType(String), GetType(JaltaRioDatePicker))
    Public Property ToolTipInicial As String
        Get
            Return CType(GetValue(ToolTipInicialProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipInicialProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DateBindingProperty As DependencyProperty = DependencyProperty.Register("DateBinding", GetType(Object), GetType(JaltaRioDatePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    Public Property DateBinding As Object
        Get
            Return GetValue(DateBindingProperty)
        End Get
        Set(value As Object)
            SetValue(DateBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Value_MinimoProperty As DependencyProperty = DependencyProperty.Register("Value_Minimo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Value_Minimo As String
        Get
            Return CType(GetValue(Value_MinimoProperty), String)
        End Get
        Set(value As String)
            SetValue(Value_MinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_NomeProperty As DependencyProperty = DependencyProperty.Register("Campo_Nome", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Campo_Nome As String
        Get
            Return CType(GetValue(Campo_NomeProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_NomeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Bind_Control_PropertyProperty As DependencyProperty = DependencyProperty.Register("Campo_Bind_Control_Property", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Campo_Bind_Control_Property As String
        Get
            Return CType(GetValue(Campo_Bind_Control_PropertyProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Bind_Control_PropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Bind_Entity_PropertyProperty As DependencyProperty = DependencyProperty.Register("Campo_Bind_Entity_Property", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Campo_Bind_Entity_Property As String
        Get
            Return CType(GetValue(Campo_Bind_Entity_PropertyProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Bind_Entity_PropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Costume_WidthProperty As DependencyProperty = DependencyProperty.Register("Costume_Width", GetType(Double), GetType(JaltaRioDatePicker))
    Public Property Costume_Width As Double
        Get
            Return CType(GetValue(Costume_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Costume_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tool_Tip_MessageProperty As DependencyProperty = DependencyProperty.Register("Tool_Tip_Message", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tool_Tip_Message As String
        Get
            Return CType(GetValue(Tool_Tip_MessageProperty), String)
        End Get
        Set(value As String)
            SetValue(Tool_Tip_MessageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_EnableProperty As DependencyProperty = DependencyProperty.Register("Campo_Enable", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Campo_Enable As Boolean
        Get
            Return CType(GetValue(Campo_EnableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_EnableProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Bind_Text_Entity_PropertyProperty As DependencyProperty = DependencyProperty.Register("Campo_Bind_Text_Entity_Property", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Campo_Bind_Text_Entity_Property As String
        Get
            Return CType(GetValue(Campo_Bind_Text_Entity_PropertyProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Bind_Text_Entity_PropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_VisibleProperty As DependencyProperty = DependencyProperty.Register("Campo_Visible", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Campo_Visible As Boolean
        Get
            Return CType(GetValue(Campo_VisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconToolTipProperty As DependencyProperty = DependencyProperty.Register("IconToolTip", GetType(String), GetType(JaltaRioDatePicker))
    Public Property IconToolTip As String
        Get
            Return CType(GetValue(IconToolTipProperty), String)
        End Get
        Set(value As String)
            SetValue(IconToolTipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly UseIconProperty As DependencyProperty = DependencyProperty.Register("UseIcon", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property UseIcon As Boolean
        Get
            Return CType(GetValue(UseIconProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(UseIconProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Data_ObrigatoriaProperty As DependencyProperty = DependencyProperty.Register("Data_Obrigatoria", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Data_Obrigatoria As Boolean
        Get
            Return CType(GetValue(Data_ObrigatoriaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Data_ObrigatoriaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mini_TituloProperty As DependencyProperty = DependencyProperty.Register("Mini_Titulo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Mini_Titulo As String
        Get
            Return CType(GetValue(Mini_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Mini_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Background_Mini_TituloProperty As DependencyProperty = DependencyProperty.Register("Background_Mini_Titulo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Background_Mini_Titulo As String
        Get
            Return CType(GetValue(Background_Mini_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Background_Mini_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_DataProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Data", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tamanho_Data As String
        Get
            Return CType(GetValue(Tamanho_DataProperty), String)
        End Get
        Set(value As String)
            SetValue(Tamanho_DataProperty, value)
        End Set
    End Property

    Public Shared ReadOnly d_Mostrar_Botao_LimparProperty As DependencyProperty = DependencyProperty.Register("d_Mostrar_Botao_Limpar", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property d_Mostrar_Botao_Limpar As Boolean
        Get
            Return CType(GetValue(d_Mostrar_Botao_LimparProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(d_Mostrar_Botao_LimparProperty, value)
        End Set
    End Property

    Public Shared ReadOnly a_se_referenciaProperty As DependencyProperty = DependencyProperty.Register("a_se_referencia", GetType(String), GetType(JaltaRioDatePicker))
    Public Property a_se_referencia As String
        Get
            Return CType(GetValue(a_se_referenciaProperty), String)
        End Get
        Set(value As String)
            SetValue(a_se_referenciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayDateStartProperty As DependencyProperty = DependencyProperty.Register("DisplayDateStart", GetType(String), GetType(JaltaRioDatePicker))
    Public Property DisplayDateStart As String
        Get
            Return CType(GetValue(DisplayDateStartProperty), String)
        End Get
        Set(value As String)
            SetValue(DisplayDateStartProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayDateEndProperty As DependencyProperty = DependencyProperty.Register("DisplayDateEnd", GetType(String), GetType(JaltaRioDatePicker))
    Public Property DisplayDateEnd As String
        Get
            Return CType(GetValue(DisplayDateEndProperty), String)
        End Get
        Set(value As String)
            SetValue(DisplayDateEndProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BordasAredondadasProperty As DependencyProperty = DependencyProperty.Register("BordasAredondadas", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property BordasAredondadas As Object
        Get
            Return GetValue(BordasAredondadasProperty)
        End Get
        Set(value As Object)
            SetValue(BordasAredondadasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AutoFecharProperty As DependencyProperty = DependencyProperty.Register("AutoFechar", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property AutoFechar As Boolean
        Get
            Return CType(GetValue(AutoFecharProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AutoFecharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDropDownButton_IsOpenProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDropDownButton_IsOpen", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property JaltaRioDropDownButton_IsOpen As Object
        Get
            Return GetValue(JaltaRioDropDownButton_IsOpenProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRioDropDownButton_IsOpenProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Limite_DataProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Limite_Data", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property JaltaRio_Limite_Data As Object
        Get
            Return GetValue(JaltaRio_Limite_DataProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRio_Limite_DataProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostraHoraSegundosProperty As DependencyProperty = DependencyProperty.Register("MostraHoraSegundos", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property MostraHoraSegundos As Boolean
        Get
            Return CType(GetValue(MostraHoraSegundosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostraHoraSegundosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostraTextoProperty As DependencyProperty = DependencyProperty.Register("MostraTexto", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property MostraTexto As Boolean
        Get
            Return CType(GetValue(MostraTextoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostraTextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_do_SplashProperty As DependencyProperty = DependencyProperty.Register("Nome_do_Splash", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Nome_do_Splash As Object
        Get
            Return GetValue(Nome_do_SplashProperty)
        End Get
        Set(value As Object)
            SetValue(Nome_do_SplashProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PermiteDatasSuperioresAHojeProperty As DependencyProperty = DependencyProperty.Register("PermiteDatasSuperioresAHoje", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property PermiteDatasSuperioresAHoje As Boolean
        Get
            Return CType(GetValue(PermiteDatasSuperioresAHojeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PermiteDatasSuperioresAHojeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoNuloValorMaximoProperty As DependencyProperty = DependencyProperty.Register("TextoNuloValorMaximo", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property TextoNuloValorMaximo As Object
        Get
            Return GetValue(TextoNuloValorMaximoProperty)
        End Get
        Set(value As Object)
            SetValue(TextoNuloValorMaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoNuloValorMinimoProperty As DependencyProperty = DependencyProperty.Register("TextoNuloValorMinimo", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property TextoNuloValorMinimo As Object
        Get
            Return GetValue(TextoNuloValorMinimoProperty)
        End Get
        Set(value As Object)
            SetValue(TextoNuloValorMinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorMinimoProperty As DependencyProperty = DependencyProperty.Register("ValorMinimo", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property ValorMinimo As Object
        Get
            Return GetValue(ValorMinimoProperty)
        End Get
        Set(value As Object)
            SetValue(ValorMinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ControleVisivelProperty As DependencyProperty = DependencyProperty.Register("ControleVisivel", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property ControleVisivel As Object
        Get
            Return GetValue(ControleVisivelProperty)
        End Get
        Set(value As Object)
            SetValue(ControleVisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DateTimeProperty As DependencyProperty = DependencyProperty.Register("DateTime", GetType(Object), GetType(JaltaRioDatePicker), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    Public Property DateTime As Object
        Get
            Return GetValue(DateTimeProperty)
        End Get
        Set(value As Object)
            SetValue(DateTimeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AutoFill_DateProperty As DependencyProperty = DependencyProperty.Register("AutoFill_Date", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property AutoFill_Date As Boolean
        Get
            Return CType(GetValue(AutoFill_DateProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AutoFill_DateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Altura_LinhaProperty As DependencyProperty = DependencyProperty.Register("Altura_Linha", GetType(Double), GetType(JaltaRioDatePicker))
    Public Property Altura_Linha As Double
        Get
            Return CType(GetValue(Altura_LinhaProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Altura_LinhaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Largura_ValorProperty As DependencyProperty = DependencyProperty.Register("Largura_Valor", GetType(Double), GetType(JaltaRioDatePicker))
    Public Property Largura_Valor As Double
        Get
            Return CType(GetValue(Largura_ValorProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Largura_ValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ProdutoProperty As DependencyProperty = DependencyProperty.Register("Produto", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Produto As String
        Get
            Return CType(GetValue(ProdutoProperty), String)
        End Get
        Set(value As String)
            SetValue(ProdutoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TemZoomProperty As DependencyProperty = DependencyProperty.Register("TemZoom", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property TemZoom As Boolean
        Get
            Return CType(GetValue(TemZoomProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TemZoomProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_LabelProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Label", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Mostrar_Label As Boolean
        Get
            Return CType(GetValue(Mostrar_LabelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Asc_DescProperty As DependencyProperty = DependencyProperty.Register("Asc_Desc", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Asc_Desc As String
        Get
            Return CType(GetValue(Asc_DescProperty), String)
        End Get
        Set(value As String)
            SetValue(Asc_DescProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MinValueProperty As DependencyProperty = DependencyProperty.Register("MinValue", GetType(String), GetType(JaltaRioDatePicker))
    Public Property MinValue As String
        Get
            Return CType(GetValue(MinValueProperty), String)
        End Get
        Set(value As String)
            SetValue(MinValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxValueProperty As DependencyProperty = DependencyProperty.Register("MaxValue", GetType(String), GetType(JaltaRioDatePicker))
    Public Property MaxValue As String
        Get
            Return CType(GetValue(MaxValueProperty), String)
        End Get
        Set(value As String)
            SetValue(MaxValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Aceita_VazioProperty As DependencyProperty = DependencyProperty.Register("Aceita_Vazio", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Aceita_Vazio As Boolean
        Get
            Return CType(GetValue(Aceita_VazioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Aceita_VazioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoCompProperty As DependencyProperty = DependencyProperty.Register("TextoComp", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property TextoComp As Object
        Get
            Return GetValue(TextoCompProperty)
        End Get
        Set(value As Object)
            SetValue(TextoCompProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FirstDayOfWeekProperty As DependencyProperty = DependencyProperty.Register("FirstDayOfWeek", GetType(String), GetType(JaltaRioDatePicker))
    Public Property FirstDayOfWeek As String
        Get
            Return CType(GetValue(FirstDayOfWeekProperty), String)
        End Get
        Set(value As String)
            SetValue(FirstDayOfWeekProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_Data_HoraProperty As DependencyProperty = DependencyProperty.Register("Tipo_Data_Hora", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tipo_Data_Hora As String
        Get
            Return CType(GetValue(Tipo_Data_HoraProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_Data_HoraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Borda_FocoProperty As DependencyProperty = DependencyProperty.Register("Borda_Foco", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Borda_Foco As String
        Get
            Return CType(GetValue(Borda_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Borda_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_DataProperty As DependencyProperty = DependencyProperty.Register("Tipo_Data", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tipo_Data As String
        Get
            Return CType(GetValue(Tipo_DataProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_DataProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Barra_Lateral_CorProperty As DependencyProperty = DependencyProperty.Register("Barra_Lateral_Cor", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Barra_Lateral_Cor As String
        Get
            Return CType(GetValue(Barra_Lateral_CorProperty), String)
        End Get
        Set(value As String)
            SetValue(Barra_Lateral_CorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_FormatacaoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Formatacao", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tipo_Formatacao As String
        Get
            Return CType(GetValue(Tipo_FormatacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_FormatacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_AsteriscoProperty As DependencyProperty = DependencyProperty.Register("Exibir_Asterisco", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Exibir_Asterisco As Boolean
        Get
            Return CType(GetValue(Exibir_AsteriscoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibir_AsteriscoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Allow_SpinProperty As DependencyProperty = DependencyProperty.Register("Allow_Spin", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Allow_Spin As Boolean
        Get
            Return CType(GetValue(Allow_SpinProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Allow_SpinProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EhMes_AnoProperty As DependencyProperty = DependencyProperty.Register("EhMes_Ano", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property EhMes_Ano As Boolean
        Get
            Return CType(GetValue(EhMes_AnoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EhMes_AnoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_WidthProperty As DependencyProperty = DependencyProperty.Register("Titulo_Width", GetType(Double), GetType(JaltaRioDatePicker))
    Public Property Titulo_Width As Double
        Get
            Return CType(GetValue(Titulo_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Titulo_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionMinWidthProperty As DependencyProperty = DependencyProperty.Register("CaptionMinWidth", GetType(Double), GetType(JaltaRioDatePicker))
    Public Property CaptionMinWidth As Double
        Get
            Return CType(GetValue(CaptionMinWidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(CaptionMinWidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionMaxWidthProperty As DependencyProperty = DependencyProperty.Register("CaptionMaxWidth", GetType(Double), GetType(JaltaRioDatePicker))
    Public Property CaptionMaxWidth As Double
        Get
            Return CType(GetValue(CaptionMaxWidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(CaptionMaxWidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Lista_Campos_Pesquisa_NormalProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Lista_Campos_Pesquisa_Normal", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property JaltaRio_Lista_Campos_Pesquisa_Normal As Object
        Get
            Return GetValue(JaltaRio_Lista_Campos_Pesquisa_NormalProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRio_Lista_Campos_Pesquisa_NormalProperty, value)
        End Set
    End Property
    #End Region

End Class

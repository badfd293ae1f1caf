Imports System.Threading.Tasks
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading

''' <summary>
''' Campo de texto das telas. Mostra no próprio campo a mensagem de erro ou de atenção, avisa quando
''' um campo obrigatório fica em branco, aplica a máscara do campo e dispara a busca (Clicou_Lupa)
''' pelo botão da lupa, pela seta para baixo ou depois de 7 segundos sem mudança (Reseta_7_Segundos).
''' </summary>
Public Class JaltaRioTextBox
    Inherits TextBox
    Implements IJaltaRioControleBasico, IControle_Text_Align, ICampoMensagemErro

    ''' <summary>Regras de entrada que uma tela pode pedir ao campo (Validar_Entrada).</summary>
    Public Enum Tipos_Validacao_Entrada
        Nenhuma
        Cnpj
    End Enum

    ''' <summary>Máscara dos códigos de produto; a configuração da filial pode trocá-la.</summary>
    Public Shared Property Mascara_Produto As String = "Livre"

    Private WithEvents _Relogio As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(7)}
    Private _Texto_Ultima_Busca As String = Nothing
    Private _Lupa As ButtonBase
    Private _Proximo_Codigo As ButtonBase
    Private _Texto_Ao_Focar As String
    Private _Texto_Pelo_Binding As Boolean

    Shared Sub New()
        ' Every key passes first through the window that shows the box (a screen docked or not, or a window of its own, such
        ' as the release code's before any screen opens): PreviewKeyDown tunnels from the window to the focused box, then
        ' KeyDown bubbles back through the screens' handlers (Janela_PreviewKeyDown).
        EventManager.RegisterClassHandler(GetType(Window), Keyboard.PreviewKeyDownEvent, New KeyEventHandler(AddressOf Janela_PreviewKeyDown))
    End Sub

    ''' <summary>
    ''' A function key (F1 to F24, Alt too) acts on what was typed, as the click on the screen's button does: before any
    ''' screen's PreviewKeyDown or KeyDown sees it, the box with the keyboard focus hands on its own Text binding where it
    ''' waits for the leave (LostFocus or the default; an Explicit one is the screen's to push), a number box first shows
    ''' its value as its leave does (Mostrar_Valor), and a date or time box takes its value. Nothing else: the focus stays,
    ''' and the box's leave (Sair_Do_Campo, the screens' LostFocus lookups and messages) runs when the focus really leaves
    ''' it, as the screens' own handlers expect.
    ''' </summary>
    Private Shared Sub Janela_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        Dim Tecla = If(e.Key = Key.System, e.SystemKey, e.Key)
        Dim Campo = TryCast(e.OriginalSource, TextBox)
        If Campo Is Nothing OrElse Tecla < Key.F1 OrElse Tecla > Key.F24 Then Return
        TryCast(Campo, JaltaRioDatePicker)?.Atualiza_Data()
        TryCast(Campo, JaltaRioTimePicker)?.Atualiza_Hora()
        Dim Ligacao = Campo.GetBindingExpression(TextProperty)
        If Ligacao IsNot Nothing AndAlso Ligacao.IsDirty AndAlso (Ligacao.ParentBinding.UpdateSourceTrigger = UpdateSourceTrigger.LostFocus OrElse
                                                             Ligacao.ParentBinding.UpdateSourceTrigger = UpdateSourceTrigger.Default) Then
            TryCast(Campo, JaltaRioTextBoxNumerico)?.Mostrar_Valor()
            Ligacao.UpdateSource()
        End If
    End Sub

#Region "Eventos"

    Public Shared ReadOnly Clicou_LupaEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Clicou_Lupa", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(JaltaRioTextBox))
    Public Shared ReadOnly Clicou_Proximo_CodigoEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Clicou_Proximo_Codigo", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(JaltaRioTextBox))
    Public Shared ReadOnly Seta_CimaEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Seta_Cima", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(JaltaRioTextBox))

    ''' <summary>O usuário pediu a busca do campo (lupa, seta para baixo ou fim da espera).</summary>
    Public Custom Event Clicou_Lupa As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](Clicou_LupaEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](Clicou_LupaEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>O usuário pediu o próximo código livre (botão do modelo do campo).</summary>
    Public Custom Event Clicou_Proximo_Codigo As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](Clicou_Proximo_CodigoEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](Clicou_Proximo_CodigoEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>O usuário apertou a seta para cima no campo.</summary>
    Public Custom Event Seta_Cima As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](Seta_CimaEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](Seta_CimaEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>Dispara a busca do campo.</summary>
    Public Sub Pesquisar()
        _Relogio.Stop()
        _Texto_Ultima_Busca = Text
        Me.RaiseEvent(New Clicou_LupaEventArgs(Clicou_LupaEvent, Me))
    End Sub

#End Region

#Region "Mensagens e obrigatoriedade"

    Public Shared ReadOnly Mensagem_ErroProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata("", AddressOf Mensagem_Mudou))
    Public Shared ReadOnly Mensagem_AtencaoProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Atencao", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata("", AddressOf Mensagem_Mudou))
    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(""))
    Public Shared ReadOnly Campo_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Campo_Obrigatorio", GetType(Boolean), GetType(JaltaRioTextBox), New PropertyMetadata(False))
    Public Shared ReadOnly RequeridoProperty As DependencyProperty = DependencyProperty.Register("Requerido", GetType(Boolean), GetType(JaltaRioTextBox), New PropertyMetadata(False))

    ''' <summary>Mensagem de valor errado ou em branco, mostrada no campo até o usuário mudar o texto.</summary>
    Public Property Mensagem_Erro As String Implements ICampoMensagemErro.Mensagem_Erro
        Get
            Return CStr(GetValue(Mensagem_ErroProperty))
        End Get
        Set(value As String)
            SetValue(Mensagem_ErroProperty, If(value, ""))
        End Set
    End Property

    ''' <summary>Mensagem de atenção (um valor aceito que merece cuidado), mostrada no campo.</summary>
    Public Property Mensagem_Atencao As String
        Get
            Return CStr(GetValue(Mensagem_AtencaoProperty))
        End Get
        Set(value As String)
            SetValue(Mensagem_AtencaoProperty, If(value, ""))
        End Set
    End Property

    Public Property Titulo As String
        Get
            Return CStr(GetValue(TituloProperty))
        End Get
        Set(value As String)
            SetValue(TituloProperty, value)
        End Set
    End Property

    ''' <summary>O campo não pode ficar em branco: ao sair dele vazio, mostra a mensagem.</summary>
    Public Property Campo_Obrigatorio As Boolean
        Get
            Return CBool(GetValue(Campo_ObrigatorioProperty))
        End Get
        Set(value As Boolean)
            SetValue(Campo_ObrigatorioProperty, value)
        End Set
    End Property

    ''' <summary>O mesmo que Campo_Obrigatorio, como as telas o ligam pelo código.</summary>
    Public Property Requerido As Boolean
        Get
            Return CBool(GetValue(RequeridoProperty))
        End Get
        Set(value As Boolean)
            SetValue(RequeridoProperty, value)
        End Set
    End Property

    Private Shared Sub Mensagem_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioTextBox = CType(d, JaltaRioTextBox)
        Exibicao_Mensagens.Atualizar(Campo, Campo.Mensagem_Erro, Campo.Mensagem_Atencao)
    End Sub

    ''' <summary>Confere o campo obrigatório e a máscara; mostra e devolve a mensagem (vazia se o valor serve).</summary>
    Public Overridable Function Validar() As String
        Dim Mensagem As String = ""
        If (Campo_Obrigatorio OrElse Requerido) AndAlso String.IsNullOrWhiteSpace(Text) Then
            Mensagem = Regras_Validacao.Mensagem_Campo_Obrigatorio(Titulo)
        ElseIf Text <> "" AndAlso Regras_Mascara.Eh_Posicional(Mascara) AndAlso Not Regras_Mascara.Completa(Mascara, Text) Then
            Mensagem = Regras_Validacao.Mensagem_Incompleto(Titulo, Mascara)
        End If
        If Mensagem <> "" Then Mensagem_Erro = Mensagem
        Return Mensagem
    End Function

#End Region

#Region "Busca"

    Public Shared ReadOnly MascaraProperty As DependencyProperty = DependencyProperty.Register("Mascara", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata("", AddressOf Mascara_Mudou))
    Public Shared ReadOnly Mostrar_LupaProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Lupa", GetType(Boolean), GetType(JaltaRioTextBox), New PropertyMetadata(False))
    Public Shared ReadOnly BuscaProperty As DependencyProperty = DependencyProperty.Register("Busca", GetType(Boolean), GetType(JaltaRioTextBox), New PropertyMetadata(False))
    Public Shared ReadOnly Buscas_SeguidasProperty As DependencyProperty = DependencyProperty.Register("Buscas_Seguidas", GetType(Boolean), GetType(JaltaRioTextBox), New PropertyMetadata(False))
    Public Shared ReadOnly Busca_Ignora_EnterProperty As DependencyProperty = DependencyProperty.Register("Busca_Ignora_Enter", GetType(Boolean), GetType(JaltaRioTextBox), New PropertyMetadata(False))

    ''' <summary>Máscara do campo (ver Regras_Mascara).</summary>
    Public Property Mascara As String
        Get
            Return CStr(GetValue(MascaraProperty))
        End Get
        Set(value As String)
            SetValue(MascaraProperty, value)
        End Set
    End Property

    ''' <summary>O modelo mostra o botão da lupa, e a seta para baixo busca.</summary>
    Public Property Mostrar_Lupa As Boolean
        Get
            Return CBool(GetValue(Mostrar_LupaProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_LupaProperty, value)
        End Set
    End Property

    ''' <summary>A seta para baixo e o Enter disparam a busca do campo.</summary>
    Public Property Busca As Boolean
        Get
            Return CBool(GetValue(BuscaProperty))
        End Get
        Set(value As Boolean)
            SetValue(BuscaProperty, value)
        End Set
    End Property

    ''' <summary>Permite repetir a busca pela seta sem mudar o texto.</summary>
    Public Property Buscas_Seguidas As Boolean
        Get
            Return CBool(GetValue(Buscas_SeguidasProperty))
        End Get
        Set(value As Boolean)
            SetValue(Buscas_SeguidasProperty, value)
        End Set
    End Property

    ''' <summary>O Enter confirma o texto digitado sem buscar: cancela a busca que a espera de 7 segundos faria.</summary>
    Public Property Busca_Ignora_Enter As Boolean
        Get
            Return CBool(GetValue(Busca_Ignora_EnterProperty))
        End Get
        Set(value As Boolean)
            SetValue(Busca_Ignora_EnterProperty, value)
        End Set
    End Property

    Private Shared Sub Mascara_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioTextBox = CType(d, JaltaRioTextBox)
        If Regras_Mascara.Maiusculas(CStr(e.NewValue)) Then Campo.CharacterCasing = CharacterCasing.Upper
    End Sub

    ''' <summary>Recomeça a espera de 7 segundos; sem nova mudança nesse tempo, o campo busca.</summary>
    Public Sub Reseta_7_Segundos()
        _Relogio.Stop()
        _Relogio.Start()
    End Sub

    Private Sub _Relogio_Tick(sender As Object, e As EventArgs) Handles _Relogio.Tick
        _Relogio.Stop()
        If IsEnabled AndAlso IsVisible Then Pesquisar()
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        If _Lupa IsNot Nothing Then RemoveHandler _Lupa.Click, AddressOf Lupa_Click
        If _Proximo_Codigo IsNot Nothing Then RemoveHandler _Proximo_Codigo.Click, AddressOf Proximo_Codigo_Click
        _Lupa = TryCast(GetTemplateChild("PART_Lupa"), ButtonBase)
        _Proximo_Codigo = TryCast(GetTemplateChild("PART_Proximo_Codigo"), ButtonBase)
        If _Lupa IsNot Nothing Then AddHandler _Lupa.Click, AddressOf Lupa_Click
        If _Proximo_Codigo IsNot Nothing Then AddHandler _Proximo_Codigo.Click, AddressOf Proximo_Codigo_Click
    End Sub

    ''' <summary>
    ''' A field whose Value is bound shows and edits that value (Propriedade_Value is bound to Value, as typed); one whose
    ''' Valor_Salvar or Binding_Chave is bound instead shows that value and gives back the text typed when it loses the
    ''' focus, as a code typed is looked up; one whose Texto is bound shows and edits that text.
    ''' </summary>
    Protected Overrides Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)
        Dim Valor_Tela = {ValueProperty, Valor_SalvarProperty, Binding_ChaveProperty}.FirstOrDefault(Function(P) BindingOperations.IsDataBound(Me, P))
        If Valor_Tela IsNot Nothing AndAlso Not BindingOperations.IsDataBound(Me, Propriedade_Value) Then
            SetBinding(Propriedade_Value, New Binding(Valor_Tela.Name) With {.Source = Me, .Mode = BindingMode.TwoWay,
                       .UpdateSourceTrigger = If(Valor_Tela Is ValueProperty, UpdateSourceTrigger.PropertyChanged, UpdateSourceTrigger.LostFocus),
                       .Converter = If(Propriedade_Value.PropertyType Is GetType(Decimal), New Conversor_Valor_Numerico, Nothing)})
        End If
        If BindingOperations.IsDataBound(Me, TextoProperty) AndAlso Not BindingOperations.IsDataBound(Me, TextProperty) Then
            SetBinding(TextProperty, New Binding("Texto") With {.Source = Me, .Mode = BindingMode.TwoWay})
        End If
        ' The binding given as the field's Binding is its text's: the screen can push the text typed (UpdateSource of the
        ' text's binding), and it goes back when the field loses the focus, whatever its trigger.
        Dim Ligacao_Binding = BindingOperations.GetBindingBase(Me, BindingProperty)
        If Ligacao_Binding IsNot Nothing AndAlso Not BindingOperations.IsDataBound(Me, TextProperty) Then
            BindingOperations.ClearBinding(Me, BindingProperty)
            SetBinding(TextProperty, Ligacao_Binding)
            _Texto_Pelo_Binding = True
        End If
    End Sub

    ''' <summary>The property in which the field shows and edits its Value: the text.</summary>
    Protected Overridable ReadOnly Property Propriedade_Value As DependencyProperty
        Get
            Return TextProperty
        End Get
    End Property

    Private Sub Lupa_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        Pesquisar()
    End Sub

    Private Sub Proximo_Codigo_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        Me.RaiseEvent(New RoutedEventArgs(Clicou_Proximo_CodigoEvent, Me))
    End Sub

#End Region

#Region "Teclado e texto"

    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
        MyBase.OnPreviewKeyDown(e)
        If e.Handled Then Return
        Select Case e.Key
            Case Key.Down
                If (Busca OrElse Mostrar_Lupa) AndAlso (Buscas_Seguidas OrElse _Texto_Ultima_Busca Is Nothing OrElse _Texto_Ultima_Busca <> Text) AndAlso Not AcceptsReturn Then
                    e.Handled = True
                    Pesquisar()
                End If
            Case Key.Enter
                If Busca_Ignora_Enter Then
                    _Relogio.Stop()
                ElseIf Busca AndAlso Not AcceptsReturn Then
                    e.Handled = True
                    Pesquisar()
                End If
            Case Key.Up
                If Not AcceptsReturn OrElse GetLineIndexFromCharacterIndex(CaretIndex) = 0 Then
                    Dim Args As New Seta_CimaEventArgs(Seta_CimaEvent, Me)
                    Me.RaiseEvent(Args)
                    e.Handled = Args.Handled
                End If
        End Select
    End Sub

    Protected Overrides Sub OnPreviewTextInput(e As TextCompositionEventArgs)
        If TypeOf Tipo Is Editores.Editor_Int32 AndAlso Not String.IsNullOrEmpty(e.Text) AndAlso Not e.Text.All(Function(c) Char.IsDigit(c)) Then
            e.Handled = True
            Return
        End If
        If Not String.IsNullOrEmpty(e.Text) AndAlso Not String.IsNullOrEmpty(Mascara) Then
            Dim Atual As String = Text.Remove(SelectionStart, SelectionLength)
            For Each c As Char In e.Text
                If Not Regras_Mascara.Caractere_Aceito(Mascara, Atual.Substring(0, Math.Min(SelectionStart, Atual.Length)), c) Then
                    e.Handled = True
                    Return
                End If
            Next
        End If
        MyBase.OnPreviewTextInput(e)
    End Sub

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
        If Regras_Mascara.Eh_Posicional(Mascara) Then
            Dim Formatado As String = Regras_Mascara.Aplicar(Mascara, Text)
            If Formatado <> Text Then
                Dim No_Fim As Boolean = CaretIndex >= Text.Length
                Text = Formatado
                If No_Fim Then CaretIndex = Text.Length
                Return
            End If
        End If
        MyBase.OnTextChanged(e)
        If Convert.ToString(Text_Field) <> Text Then SetCurrentValue(Text_FieldProperty, Text)
        ' A caixa de busca pesquisa sozinha 7 segundos depois da última tecla.
        If IsKeyboardFocusWithin AndAlso String.Equals(Convert.ToString(GetValue(Estilo_JaltaRioTextBoxProperty)), "Busca", StringComparison.OrdinalIgnoreCase) Then Reseta_7_Segundos()
        If IsKeyboardFocusWithin AndAlso (Mensagem_Erro <> "" OrElse Mensagem_Atencao <> "") Then
            Mensagem_Erro = ""
            Mensagem_Atencao = ""
        End If
    End Sub

    Protected Overrides Sub OnGotKeyboardFocus(e As KeyboardFocusChangedEventArgs)
        MyBase.OnGotKeyboardFocus(e)
        _Texto_Ao_Focar = Text
    End Sub

    Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
        MyBase.OnLostKeyboardFocus(e)
        If Not IsKeyboardFocusWithin Then Sair_Do_Campo()
    End Sub

    ''' <summary>
    ''' O que sair do campo faz com o texto digitado (só quando o foco sai dele de fato).
    ''' </summary>
    Public Overridable Sub Sair_Do_Campo()
        If GetLimpar_Troca_Foco(Me) AndAlso Text <> _Texto_Ao_Focar Then
            Dim Ligacao As BindingExpression = GetBindingExpression(TextProperty)
            If Ligacao IsNot Nothing AndAlso Ligacao.ParentBinding.Mode = BindingMode.OneWay Then
                Ligacao.UpdateTarget()
            Else
                Text = ""
            End If
        End If
        If TypeOf Tipo Is Editores.Editor_Int32 Then Text = CType(Tipo, Editores.Editor_Int32).Formatar(Text)
        If BindingOperations.GetBindingExpression(Me, BindingProperty) IsNot Nothing AndAlso Convert.ToString(Binding) <> Text Then SetCurrentValue(BindingProperty, If(Text = "", Nothing, Text))
        If _Texto_Pelo_Binding Then GetBindingExpression(TextProperty)?.UpdateSource()
        If (Campo_Obrigatorio OrElse Requerido) AndAlso String.IsNullOrWhiteSpace(Text) AndAlso Mensagem_Erro = "" Then
            Mensagem_Erro = Regras_Validacao.Mensagem_Campo_Obrigatorio(Titulo)
        End If
    End Sub

    ''' <summary>
    ''' Quando o texto chega ao tamanho máximo, a digitação continua no próximo campo (campos de várias
    ''' linhas divididos em caixas).
    ''' </summary>
    Public Sub Transfere_Texto_Tamanho_Maximo(Tamanho_Maximo As Integer, Proximo As TextBox)
        If Proximo Is Nothing OrElse Tamanho_Maximo <= 0 Then Return
        If Text.Length - SelectionLength >= Tamanho_Maximo Then
            Proximo.Focus()
            Proximo.CaretIndex = Proximo.Text.Length
        End If
    End Sub

    ''' <summary>Seleciona todo o texto depois que o foco e o clique terminam de chegar ao campo.</summary>
    Public Async Function Selec_Tudo() As Task
        Await Dispatcher.InvokeAsync(Sub() SelectAll(), DispatcherPriority.Input)
    End Function

#End Region

#Region "Propriedades anexadas"

    Public Shared ReadOnly Text_LabelProperty As DependencyProperty = DependencyProperty.RegisterAttached("Text_Label", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(""))
    Public Shared ReadOnly Limpar_Troca_FocoProperty As DependencyProperty = DependencyProperty.RegisterAttached("Limpar_Troca_Foco", GetType(Boolean), GetType(JaltaRioTextBox), New PropertyMetadata(False))
    Public Shared ReadOnly ValorProperty As DependencyProperty = DependencyProperty.RegisterAttached("Valor", GetType(Object), GetType(JaltaRioTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Shared ReadOnly OriginalTypeProperty As DependencyProperty = DependencyProperty.RegisterAttached("OriginalType", GetType(Type), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing))

    ''' <summary>Rótulo que o modelo do controle mostra ao lado do campo.</summary>
    Public Shared Function GetText_Label(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(Text_LabelProperty))
    End Function
    Public Shared Sub SetText_Label(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(Text_LabelProperty, Valor)
    End Sub

    ''' <summary>Ao sair do campo com o texto mudado e sem busca, volta ao valor ligado (ou limpa).</summary>
    Public Shared Function GetLimpar_Troca_Foco(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(Limpar_Troca_FocoProperty))
    End Function
    Public Shared Sub SetLimpar_Troca_Foco(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(Limpar_Troca_FocoProperty, Valor)
    End Sub

    ''' <summary>Valor escolhido na busca do campo (o texto mostra a descrição dele).</summary>
    Public Shared Function GetValor(Elemento As DependencyObject) As Object
        Return Elemento.GetValue(ValorProperty)
    End Function
    Public Shared Sub SetValor(Elemento As DependencyObject, Valor As Object)
        Elemento.SetValue(ValorProperty, Valor)
    End Sub

    ''' <summary>Tipo da entidade que o valor do campo representa.</summary>
    Public Shared Function GetOriginalType(Elemento As DependencyObject) As Type
        Return CType(Elemento.GetValue(OriginalTypeProperty), Type)
    End Function
    Public Shared Sub SetOriginalType(Elemento As DependencyObject, Valor As Type)
        Elemento.SetValue(OriginalTypeProperty, Valor)
    End Sub

    Public Property Valor As Object
        Get
            Return GetValue(ValorProperty)
        End Get
        Set(value As Object)
            SetValue(ValorProperty, value)
        End Set
    End Property

    Public Property Text_Label As String
        Get
            Return CStr(GetValue(Text_LabelProperty))
        End Get
        Set(value As String)
            SetValue(Text_LabelProperty, value)
        End Set
    End Property

#End Region

#Region "Parâmetros e tipo"

    Public Shared ReadOnly JaltaRioParametersProperty As DependencyProperty = DependencyProperty.Register("JaltaRioParameters", GetType(JaltaRioParameters), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, AddressOf Parametros_Mudou))
    Public Shared ReadOnly TipoProperty As DependencyProperty = DependencyProperty.Register("Tipo", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing))
    Public Shared ReadOnly Label_SuperiorProperty As DependencyProperty = DependencyProperty.RegisterAttached("Label_Superior", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing))

    ''' <summary>Rótulo e lupa do campo dados num só elemento.</summary>
    Public Property JaltaRioParameters As JaltaRioParameters
        Get
            Return CType(GetValue(JaltaRioParametersProperty), JaltaRioParameters)
        End Get
        Set(value As JaltaRioParameters)
            SetValue(JaltaRioParametersProperty, value)
        End Set
    End Property

    Private Shared Sub Parametros_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Parametros As JaltaRioParameters = CType(e.NewValue, JaltaRioParameters)
        If Parametros IsNot Nothing Then Parametros.Aplicar(CType(d, JaltaRioTextBox))
    End Sub

    ''' <summary>Tipo de conteúdo do campo: um nome ("Numerico" ...) ou um editor (Editores.Editor_Int32).</summary>
    Public Property Tipo As Object
        Get
            Return GetValue(TipoProperty)
        End Get
        Set(value As Object)
            SetValue(TipoProperty, value)
        End Set
    End Property

    ''' <summary>Rótulo pequeno que o modelo mostra acima do campo.</summary>
    Public Shared Function GetLabel_Superior(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(Label_SuperiorProperty))
    End Function
    Public Shared Sub SetLabel_Superior(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(Label_SuperiorProperty, Valor)
    End Sub

#End Region

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly EnabledProperty As DependencyProperty = DependencyProperty.Register("Enabled", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).IsEnabled = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Enabled As Object
        Get
            Return GetValue(EnabledProperty)
        End Get
        Set(value As Object)
            SetValue(EnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_Erro_FontSizeProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_FontSize", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Mensagem_Erro_FontSize As Object
        Get
            Return GetValue(Mensagem_Erro_FontSizeProperty)
        End Get
        Set(value As Object)
            SetValue(Mensagem_Erro_FontSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nivel_AuxiliarProperty As DependencyProperty = DependencyProperty.Register("Nivel_Auxiliar", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nivel_Auxiliar As String
        Get
            Return CType(GetValue(Nivel_AuxiliarProperty), String)
        End Get
        Set(value As String)
            SetValue(Nivel_AuxiliarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_Erro_MarginProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_Margin", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Mensagem_Erro_Margin As Integer
        Get
            Return CType(GetValue(Mensagem_Erro_MarginProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Mensagem_Erro_MarginProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextBox_MaxLengthProperty As DependencyProperty = DependencyProperty.Register("TextBox_MaxLength", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, TextBox).MaxLength = CInt(e.NewValue)))
    Public Property TextBox_MaxLength As Object
        Get
            Return GetValue(TextBox_MaxLengthProperty)
        End Get
        Set(value As Object)
            SetValue(TextBox_MaxLengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Auto_UpperProperty As DependencyProperty = DependencyProperty.Register("Auto_Upper", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).CharacterCasing = If(Regras_Validacao.Eh_Verdadeiro(e.NewValue), CharacterCasing.Upper, CharacterCasing.Normal)))
    Public Property Auto_Upper As String
        Get
            Return CType(GetValue(Auto_UpperProperty), String)
        End Get
        Set(value As String)
            SetValue(Auto_UpperProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextBox_Lost_FocusProperty As DependencyProperty = DependencyProperty.Register("TextBox_Lost_Focus", GetType(String), GetType(JaltaRioTextBox))
    Public Property TextBox_Lost_Focus As String
        Get
            Return CType(GetValue(TextBox_Lost_FocusProperty), String)
        End Get
        Set(value As String)
            SetValue(TextBox_Lost_FocusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ordem_TabelaProperty As DependencyProperty = DependencyProperty.Register("Ordem_Tabela", GetType(String), GetType(JaltaRioTextBox))
    Public Property Ordem_Tabela As String
        Get
            Return CType(GetValue(Ordem_TabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Ordem_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Codigo_Visual_OkProperty As DependencyProperty = DependencyProperty.Register("Codigo_Visual_Ok", GetType(String), GetType(JaltaRioTextBox))
    Public Property Codigo_Visual_Ok As String
        Get
            Return CType(GetValue(Codigo_Visual_OkProperty), String)
        End Get
        Set(value As String)
            SetValue(Codigo_Visual_OkProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Codigo_Visual_TextoProperty As DependencyProperty = DependencyProperty.Register("Codigo_Visual_Texto", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Codigo_Visual_Texto As Object
        Get
            Return GetValue(Codigo_Visual_TextoProperty)
        End Get
        Set(value As Object)
            SetValue(Codigo_Visual_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_InteiroProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Inteiro", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Tamanho_Inteiro As Double
        Get
            Return CType(GetValue(Tamanho_InteiroProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Tamanho_InteiroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selecionar_MDProperty As DependencyProperty = DependencyProperty.Register("Selecionar_MD", GetType(String), GetType(JaltaRioTextBox))
    Public Property Selecionar_MD As String
        Get
            Return CType(GetValue(Selecionar_MDProperty), String)
        End Get
        Set(value As String)
            SetValue(Selecionar_MDProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selecionar_Todo_CliqueProperty As DependencyProperty = DependencyProperty.Register("Selecionar_Todo_Clique", GetType(String), GetType(JaltaRioTextBox))
    Public Property Selecionar_Todo_Clique As String
        Get
            Return CType(GetValue(Selecionar_Todo_CliqueProperty), String)
        End Get
        Set(value As String)
            SetValue(Selecionar_Todo_CliqueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_Codigo_Maior_QueProperty As DependencyProperty = DependencyProperty.Register("Button_Codigo_Maior_Que", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Button_Codigo_Maior_Que As Integer
        Get
            Return CType(GetValue(Button_Codigo_Maior_QueProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Button_Codigo_Maior_QueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_Codigo_Maior_Que_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Button_Codigo_Maior_Que_Visibility", GetType(String), GetType(JaltaRioTextBox))
    Public Property Button_Codigo_Maior_Que_Visibility As String
        Get
            Return CType(GetValue(Button_Codigo_Maior_Que_VisibilityProperty), String)
        End Get
        Set(value As String)
            SetValue(Button_Codigo_Maior_Que_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly S9_VisibleProperty As DependencyProperty = DependencyProperty.Register("S9_Visible", GetType(Object), GetType(JaltaRioTextBox))
    Public Property S9_Visible As Object
        Get
            Return GetValue(S9_VisibleProperty)
        End Get
        Set(value As Object)
            SetValue(S9_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdentificadorProperty As DependencyProperty = DependencyProperty.Register("Identificador", GetType(String), GetType(JaltaRioTextBox))
    Public Property Identificador As String
        Get
            Return CType(GetValue(IdentificadorProperty), String)
        End Get
        Set(value As String)
            SetValue(IdentificadorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InformacaoProperty As DependencyProperty = DependencyProperty.Register("Informacao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Informacao As String
        Get
            Return CType(GetValue(InformacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(InformacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Obrigatorio_ApresentacaoProperty As DependencyProperty = DependencyProperty.Register("Campo_Obrigatorio_Apresentacao", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Campo_Obrigatorio_Apresentacao As Boolean
        Get
            Return CType(GetValue(Campo_Obrigatorio_ApresentacaoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_Obrigatorio_ApresentacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CodigoProperty As DependencyProperty = DependencyProperty.Register("Codigo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Codigo As String
        Get
            Return CType(GetValue(CodigoProperty), String)
        End Get
        Set(value As String)
            SetValue(CodigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_TextProperty As DependencyProperty = DependencyProperty.Register("Label_Text", GetType(String), GetType(JaltaRioTextBox))
    Public Property Label_Text As String
        Get
            Return CType(GetValue(Label_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Size_Caracteres_MaximoProperty As DependencyProperty = DependencyProperty.Register("Size_Caracteres_Maximo", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Size_Caracteres_Maximo As Double
        Get
            Return CType(GetValue(Size_Caracteres_MaximoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Size_Caracteres_MaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_AlinhamentoProperty As DependencyProperty = DependencyProperty.Register("Label_Alinhamento", GetType(String), GetType(JaltaRioTextBox))
    Public Property Label_Alinhamento As String
        Get
            Return CType(GetValue(Label_AlinhamentoProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_AlinhamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_LarguraProperty As DependencyProperty = DependencyProperty.Register("Label_Largura", GetType(String), GetType(JaltaRioTextBox))
    Public Property Label_Largura As String
        Get
            Return CType(GetValue(Label_LarguraProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_AlturaProperty As DependencyProperty = DependencyProperty.Register("Label_Altura", GetType(String), GetType(JaltaRioTextBox))
    Public Property Label_Altura As String
        Get
            Return CType(GetValue(Label_AlturaProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_AlturaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_Min_LarguraProperty As DependencyProperty = DependencyProperty.Register("Label_Min_Largura", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Label_Min_Largura As Double
        Get
            Return CType(GetValue(Label_Min_LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Label_Min_LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_Alinhamento_HorizontalProperty As DependencyProperty = DependencyProperty.Register("Text_Alinhamento_Horizontal", GetType(String), GetType(JaltaRioTextBox))
    Public Property Text_Alinhamento_Horizontal As String
        Get
            Return CType(GetValue(Text_Alinhamento_HorizontalProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_Alinhamento_HorizontalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_BaseProperty As DependencyProperty = DependencyProperty.Register("Tipo_Base", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Tipo_Base As Object
        Get
            Return GetValue(Tipo_BaseProperty)
        End Get
        Set(value As Object)
            SetValue(Tipo_BaseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Coluna_BuscaProperty As DependencyProperty = DependencyProperty.Register("Nome_Coluna_Busca", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Coluna_Busca As String
        Get
            Return CType(GetValue(Nome_Coluna_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Coluna_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LinhasProperty As DependencyProperty = DependencyProperty.Register("Linhas", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Linhas As Integer
        Get
            Return CType(GetValue(LinhasProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(LinhasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_MaximoProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Maximo", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, TextBox).MaxLength = CInt(e.NewValue)))
    Public Property Tamanho_Maximo As Object
        Get
            Return GetValue(Tamanho_MaximoProperty)
        End Get
        Set(value As Object)
            SetValue(Tamanho_MaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validar_Ao_Perder_FocoProperty As DependencyProperty = DependencyProperty.Register("Validar_Ao_Perder_Foco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Validar_Ao_Perder_Foco As Boolean
        Get
            Return CType(GetValue(Validar_Ao_Perder_FocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Validar_Ao_Perder_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_De_AjudaProperty As DependencyProperty = DependencyProperty.Register("Mensagem_De_Ajuda", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mensagem_De_Ajuda As String
        Get
            Return CType(GetValue(Mensagem_De_AjudaProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_De_AjudaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Orientacao_Mensagem_De_AjudaProperty As DependencyProperty = DependencyProperty.Register("Orientacao_Mensagem_De_Ajuda", GetType(String), GetType(JaltaRioTextBox))
    Public Property Orientacao_Mensagem_De_Ajuda As String
        Get
            Return CType(GetValue(Orientacao_Mensagem_De_AjudaProperty), String)
        End Get
        Set(value As String)
            SetValue(Orientacao_Mensagem_De_AjudaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Permitir_Busca_AutomaticaProperty As DependencyProperty = DependencyProperty.Register("Permitir_Busca_Automatica", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Permitir_Busca_Automatica As Boolean
        Get
            Return CType(GetValue(Permitir_Busca_AutomaticaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Permitir_Busca_AutomaticaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StretchProperty As DependencyProperty = DependencyProperty.Register("Stretch", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Stretch As Boolean
        Get
            Return CType(GetValue(StretchProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(StretchProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_EntradaProperty As DependencyProperty = DependencyProperty.Register("Mascara_Entrada", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mascara_Entrada As String
        Get
            Return CType(GetValue(Mascara_EntradaProperty), String)
        End Get
        Set(value As String)
            SetValue(Mascara_EntradaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_informativoProperty As DependencyProperty = DependencyProperty.Register("Texto_informativo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Texto_informativo As String
        Get
            Return CType(GetValue(Texto_informativoProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_informativoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Descarta_Caracteres_De_AtalhoProperty As DependencyProperty = DependencyProperty.Register("Descarta_Caracteres_De_Atalho", GetType(String), GetType(JaltaRioTextBox))
    Public Property Descarta_Caracteres_De_Atalho As String
        Get
            Return CType(GetValue(Descarta_Caracteres_De_AtalhoProperty), String)
        End Get
        Set(value As String)
            SetValue(Descarta_Caracteres_De_AtalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alinhamento_VerticalProperty As DependencyProperty = DependencyProperty.Register("Alinhamento_Vertical", GetType(String), GetType(JaltaRioTextBox))
    Public Property Alinhamento_Vertical As String
        Get
            Return CType(GetValue(Alinhamento_VerticalProperty), String)
        End Get
        Set(value As String)
            SetValue(Alinhamento_VerticalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdentificacaoProperty As DependencyProperty = DependencyProperty.Register("Identificacao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Identificacao As String
        Get
            Return CType(GetValue(IdentificacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(IdentificacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Tabela_ColunaProperty As DependencyProperty = DependencyProperty.Register("Nome_Tabela_Coluna", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Tabela_Coluna As String
        Get
            Return CType(GetValue(Nome_Tabela_ColunaProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Tabela_ColunaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_ClasseProperty As DependencyProperty = DependencyProperty.Register("Nome_Classe", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Classe As String
        Get
            Return CType(GetValue(Nome_ClasseProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_ClasseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_CampoProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Campo As String
        Get
            Return CType(GetValue(Nome_CampoProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TemLupaProperty As DependencyProperty = DependencyProperty.Register("TemLupa", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property TemLupa As String
        Get
            Return CType(GetValue(TemLupaProperty), String)
        End Get
        Set(value As String)
            SetValue(TemLupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_SalvarProperty As DependencyProperty = DependencyProperty.Register("Valor_Salvar", GetType(Object), GetType(JaltaRioTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Property Valor_Salvar As Object
        Get
            Return GetValue(Valor_SalvarProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValidacaoProperty As DependencyProperty = DependencyProperty.Register("Validacao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Validacao As String
        Get
            Return CType(GetValue(ValidacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(ValidacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Obrigatorio", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Campo_Obrigatorio = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Obrigatorio As String
        Get
            Return CType(GetValue(ObrigatorioProperty), String)
        End Get
        Set(value As String)
            SetValue(ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Linha_Vazia_SelectProperty As DependencyProperty = DependencyProperty.Register("Linha_Vazia_Select", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Linha_Vazia_Select As Boolean
        Get
            Return CType(GetValue(Linha_Vazia_SelectProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Linha_Vazia_SelectProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Default_TextProperty As DependencyProperty = DependencyProperty.Register("Default_Text", GetType(String), GetType(JaltaRioTextBox))
    Public Property Default_Text As String
        Get
            Return CType(GetValue(Default_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(Default_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Default_Text_ForegroundProperty As DependencyProperty = DependencyProperty.Register("Default_Text_Foreground", GetType(String), GetType(JaltaRioTextBox))
    Public Property Default_Text_Foreground As String
        Get
            Return CType(GetValue(Default_Text_ForegroundProperty), String)
        End Get
        Set(value As String)
            SetValue(Default_Text_ForegroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LinesCharProperty As DependencyProperty = DependencyProperty.Register("LinesChar", GetType(String), GetType(JaltaRioTextBox))
    Public Property LinesChar As String
        Get
            Return CType(GetValue(LinesCharProperty), String)
        End Get
        Set(value As String)
            SetValue(LinesCharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tecla_Pula_Sem_ShiftProperty As DependencyProperty = DependencyProperty.Register("Tecla_Pula_Sem_Shift", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tecla_Pula_Sem_Shift As String
        Get
            Return CType(GetValue(Tecla_Pula_Sem_ShiftProperty), String)
        End Get
        Set(value As String)
            SetValue(Tecla_Pula_Sem_ShiftProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Binding_DataFieldProperty As DependencyProperty = DependencyProperty.Register("Binding_DataField", GetType(String), GetType(JaltaRioTextBox))
    Public Property Binding_DataField As String
        Get
            Return CType(GetValue(Binding_DataFieldProperty), String)
        End Get
        Set(value As String)
            SetValue(Binding_DataFieldProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tecla_Pula_Com_ShiftProperty As DependencyProperty = DependencyProperty.Register("Tecla_Pula_Com_Shift", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tecla_Pula_Com_Shift As String
        Get
            Return CType(GetValue(Tecla_Pula_Com_ShiftProperty), String)
        End Get
        Set(value As String)
            SetValue(Tecla_Pula_Com_ShiftProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Max_LengthProperty As DependencyProperty = DependencyProperty.Register("Max_Length", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, TextBox).MaxLength = CInt(e.NewValue)))
    Public Property Max_Length As Object
        Get
            Return GetValue(Max_LengthProperty)
        End Get
        Set(value As Object)
            SetValue(Max_LengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_MaxLengthProperty As DependencyProperty = DependencyProperty.Register("Text_MaxLength", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Text_MaxLength As Object
        Get
            Return GetValue(Text_MaxLengthProperty)
        End Get
        Set(value As Object)
            SetValue(Text_MaxLengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StyleTextBlockProperty As DependencyProperty = DependencyProperty.Register("StyleTextBlock", GetType(Object), GetType(JaltaRioTextBox))
    Public Property StyleTextBlock As Object
        Get
            Return GetValue(StyleTextBlockProperty)
        End Get
        Set(value As Object)
            SetValue(StyleTextBlockProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StyleTextBoxProperty As DependencyProperty = DependencyProperty.Register("StyleTextBox", GetType(Object), GetType(JaltaRioTextBox))
    Public Property StyleTextBox As Object
        Get
            Return GetValue(StyleTextBoxProperty)
        End Get
        Set(value As Object)
            SetValue(StyleTextBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelWidthProperty As DependencyProperty = DependencyProperty.Register("LabelWidth", GetType(Double), GetType(JaltaRioTextBox))
    Public Property LabelWidth As Double
        Get
            Return CType(GetValue(LabelWidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(LabelWidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Filtro_TipoProperty As DependencyProperty = DependencyProperty.Register("Filtro_Tipo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Filtro_Tipo As String
        Get
            Return CType(GetValue(Filtro_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(Filtro_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_TabelaProperty As DependencyProperty = DependencyProperty.Register("Nome_Tabela", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Tabela As String
        Get
            Return CType(GetValue(Nome_TabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lupa_OcultaProperty As DependencyProperty = DependencyProperty.Register("Lupa_Oculta", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Lupa_Oculta As Boolean
        Get
            Return CType(GetValue(Lupa_OcultaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Lupa_OcultaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_DisplayProperty As DependencyProperty = DependencyProperty.Register("Texto_Display", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Texto_Display As String
        Get
            Return CType(GetValue(Texto_DisplayProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_DisplayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_DisplayProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Display", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tamanho_Display As String
        Get
            Return CType(GetValue(Tamanho_DisplayProperty), String)
        End Get
        Set(value As String)
            SetValue(Tamanho_DisplayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lupa_VisivelProperty As DependencyProperty = DependencyProperty.Register("Lupa_Visivel", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Lupa_Visivel As String
        Get
            Return CType(GetValue(Lupa_VisivelProperty), String)
        End Get
        Set(value As String)
            SetValue(Lupa_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Filtro_Validar_SempreProperty As DependencyProperty = DependencyProperty.Register("Filtro_Validar_Sempre", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Filtro_Validar_Sempre As Boolean
        Get
            Return CType(GetValue(Filtro_Validar_SempreProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Filtro_Validar_SempreProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Filtro_Caracteres_MaximoProperty As DependencyProperty = DependencyProperty.Register("Filtro_Caracteres_Maximo", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Filtro_Caracteres_Maximo As Integer
        Get
            Return CType(GetValue(Filtro_Caracteres_MaximoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Filtro_Caracteres_MaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Filtro_Tipo_DadosProperty As DependencyProperty = DependencyProperty.Register("Filtro_Tipo_Dados", GetType(String), GetType(JaltaRioTextBox))
    Public Property Filtro_Tipo_Dados As String
        Get
            Return CType(GetValue(Filtro_Tipo_DadosProperty), String)
        End Get
        Set(value As String)
            SetValue(Filtro_Tipo_DadosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Watermark_VisivelProperty As DependencyProperty = DependencyProperty.Register("Watermark_Visivel", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Watermark_Visivel As Boolean
        Get
            Return CType(GetValue(Watermark_VisivelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Watermark_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoControleProperty As DependencyProperty = DependencyProperty.Register("TipoControle", GetType(String), GetType(JaltaRioTextBox))
    Public Property TipoControle As String
        Get
            Return CType(GetValue(TipoControleProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoControleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InputPreferenceProperty As DependencyProperty = DependencyProperty.Register("InputPreference", GetType(String), GetType(JaltaRioTextBox))
    Public Property InputPreference As String
        Get
            Return CType(GetValue(InputPreferenceProperty), String)
        End Get
        Set(value As String)
            SetValue(InputPreferenceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DecimalPlacesProperty As DependencyProperty = DependencyProperty.Register("DecimalPlaces", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property DecimalPlaces As Integer
        Get
            Return CType(GetValue(DecimalPlacesProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(DecimalPlacesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_HistoricoProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Historico", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostrar_Historico As Boolean
        Get
            Return CType(GetValue(Mostrar_HistoricoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_HistoricoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Decorador_TituloProperty As DependencyProperty = DependencyProperty.Register("Decorador_Titulo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Decorador_Titulo As String
        Get
            Return CType(GetValue(Decorador_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Decorador_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemTemplateProperty As DependencyProperty = DependencyProperty.Register("ItemTemplate", GetType(Object), GetType(JaltaRioTextBox))
    Public Property ItemTemplate As Object
        Get
            Return GetValue(ItemTemplateProperty)
        End Get
        Set(value As Object)
            SetValue(ItemTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloIndicadorProperty As DependencyProperty = DependencyProperty.Register("TituloIndicador", GetType(String), GetType(JaltaRioTextBox))
    Public Property TituloIndicador As String
        Get
            Return CType(GetValue(TituloIndicadorProperty), String)
        End Get
        Set(value As String)
            SetValue(TituloIndicadorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Means_To_Select_OptionsProperty As DependencyProperty = DependencyProperty.Register("Means_To_Select_Options", GetType(String), GetType(JaltaRioTextBox))
    Public Property Means_To_Select_Options As String
        Get
            Return CType(GetValue(Means_To_Select_OptionsProperty), String)
        End Get
        Set(value As String)
            SetValue(Means_To_Select_OptionsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColumnCodigoProperty As DependencyProperty = DependencyProperty.Register("ColumnCodigo", GetType(String), GetType(JaltaRioTextBox))
    Public Property ColumnCodigo As String
        Get
            Return CType(GetValue(ColumnCodigoProperty), String)
        End Get
        Set(value As String)
            SetValue(ColumnCodigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColumnDescricaoProperty As DependencyProperty = DependencyProperty.Register("ColumnDescricao", GetType(String), GetType(JaltaRioTextBox))
    Public Property ColumnDescricao As String
        Get
            Return CType(GetValue(ColumnDescricaoProperty), String)
        End Get
        Set(value As String)
            SetValue(ColumnDescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostrarCodigoProperty As DependencyProperty = DependencyProperty.Register("MostrarCodigo", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property MostrarCodigo As Boolean
        Get
            Return CType(GetValue(MostrarCodigoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostrarCodigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorPadraoProperty As DependencyProperty = DependencyProperty.Register("ValorPadrao", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, AddressOf ValorPadrao_Mudou))
    Public Property ValorPadrao As Object
        Get
            Return GetValue(ValorPadraoProperty)
        End Get
        Set(value As Object)
            SetValue(ValorPadraoProperty, value)
        End Set
    End Property

    ''' <summary>A field still empty once its bindings are read starts with its default value, handed on to its binding as if typed.</summary>
    Private Shared Sub ValorPadrao_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioTextBox = CType(d, JaltaRioTextBox)
        Campo.Dispatcher.BeginInvoke(Sub()
                                         If Campo.ValorPadrao Is Nothing OrElse Not String.IsNullOrEmpty(Campo.Text) Then Return
                                         Campo.Text = Campo.ValorPadrao.ToString()
                                         Campo.GetBindingExpression(TextProperty)?.UpdateSource()
                                     End Sub, DispatcherPriority.Loaded)
    End Sub

    Public Shared ReadOnly LabelTextoProperty As DependencyProperty = DependencyProperty.Register("LabelTexto", GetType(String), GetType(JaltaRioTextBox))
    Public Property LabelTexto As String
        Get
            Return CType(GetValue(LabelTextoProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelTextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaminhoBindingProperty As DependencyProperty = DependencyProperty.Register("CaminhoBinding", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, AddressOf CaminhoBinding_Mudou))
    Public Property CaminhoBinding As String
        Get
            Return CType(GetValue(CaminhoBindingProperty), String)
        End Get
        Set(value As String)
            SetValue(CaminhoBindingProperty, value)
        End Set
    End Property

    ''' <summary>The field shows and edits the member of its data context that CaminhoBinding names, given back when it loses the focus.</summary>
    Private Shared Sub CaminhoBinding_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If String.IsNullOrEmpty(CStr(e.NewValue)) Then Return
        CType(d, JaltaRioTextBox).SetBinding(TextProperty, New Binding(CStr(e.NewValue)) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.LostFocus})
    End Sub

    Public Shared ReadOnly DefinirFocoProperty As DependencyProperty = DependencyProperty.Register("DefinirFoco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property DefinirFoco As Boolean
        Get
            Return CType(GetValue(DefinirFocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(DefinirFocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Cabecalho", GetType(String), GetType(JaltaRioTextBox))
    Public Property Cabecalho As String
        Get
            Return CType(GetValue(CabecalhoProperty), String)
        End Get
        Set(value As String)
            SetValue(CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FonteTamMenorProperty As DependencyProperty = DependencyProperty.Register("FonteTamMenor", GetType(String), GetType(JaltaRioTextBox))
    Public Property FonteTamMenor As String
        Get
            Return CType(GetValue(FonteTamMenorProperty), String)
        End Get
        Set(value As String)
            SetValue(FonteTamMenorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SomenteNumerosProperty As DependencyProperty = DependencyProperty.Register("SomenteNumeros", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property SomenteNumeros As Boolean
        Get
            Return CType(GetValue(SomenteNumerosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SomenteNumerosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LupaProperty As DependencyProperty = DependencyProperty.Register("Lupa", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Lupa As String
        Get
            Return CType(GetValue(LupaProperty), String)
        End Get
        Set(value As String)
            SetValue(LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_AutomaticoProperty As DependencyProperty = DependencyProperty.Register("Texto_Automatico", GetType(String), GetType(JaltaRioTextBox))
    Public Property Texto_Automatico As String
        Get
            Return CType(GetValue(Texto_AutomaticoProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_AutomaticoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HabilitadoProperty As DependencyProperty = DependencyProperty.Register("Habilitado", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).IsEnabled = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Habilitado As Object
        Get
            Return GetValue(HabilitadoProperty)
        End Get
        Set(value As Object)
            SetValue(HabilitadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Alterado_EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Campo_Alterado_Etiqueta", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Campo_Alterado_Etiqueta As Object
        Get
            Return GetValue(Campo_Alterado_EtiquetaProperty)
        End Get
        Set(value As Object)
            SetValue(Campo_Alterado_EtiquetaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ComportamentoListBoxProperty As DependencyProperty = DependencyProperty.Register("ComportamentoListBox", GetType(Object), GetType(JaltaRioTextBox))
    Public Property ComportamentoListBox As Object
        Get
            Return GetValue(ComportamentoListBoxProperty)
        End Get
        Set(value As Object)
            SetValue(ComportamentoListBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Etiqueta_FocoProperty As DependencyProperty = DependencyProperty.Register("Etiqueta_Foco", GetType(String), GetType(JaltaRioTextBox))
    Public Property Etiqueta_Foco As String
        Get
            Return CType(GetValue(Etiqueta_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Etiqueta_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Botao_ExcluirProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botao_Excluir", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Exibir_Botao_Excluir As Boolean
        Get
            Return CType(GetValue(Exibir_Botao_ExcluirProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Botao_ExcluirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Botao_ListaProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botao_Lista", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Exibir_Botao_Lista As Boolean
        Get
            Return CType(GetValue(Exibir_Botao_ListaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Botao_ListaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Etiqueta_FocoProperty As DependencyProperty = DependencyProperty.Register("Exibir_Etiqueta_Foco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Exibir_Etiqueta_Foco As Boolean
        Get
            Return CType(GetValue(Exibir_Etiqueta_FocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Etiqueta_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_LupaProperty As DependencyProperty = DependencyProperty.Register("Exibir_Lupa", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Exibir_Lupa As Object
        Get
            Return GetValue(Exibir_LupaProperty)
        End Get
        Set(value As Object)
            SetValue(Exibir_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_Menu_ContextualProperty As DependencyProperty = DependencyProperty.Register("Exibir_Menu_Contextual", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Exibir_Menu_Contextual As Boolean
        Get
            Return CType(GetValue(Exibir_Menu_ContextualProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibir_Menu_ContextualProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Label As String
        Get
            Return CType(GetValue(LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorTituloProperty As DependencyProperty = DependencyProperty.Register("CorTitulo", GetType(Object), GetType(JaltaRioTextBox))
    Public Property CorTitulo As Object
        Get
            Return GetValue(CorTituloProperty)
        End Get
        Set(value As Object)
            SetValue(CorTituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilita_BuscaProperty As DependencyProperty = DependencyProperty.Register("Habilita_Busca", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Habilita_Busca As Object
        Get
            Return GetValue(Habilita_BuscaProperty)
        End Get
        Set(value As Object)
            SetValue(Habilita_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Grupo_CoresProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Grupo_Cores", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRio_Grupo_Cores As String
        Get
            Return CType(GetValue(JaltaRio_Grupo_CoresProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRio_Grupo_CoresProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Grupo_Cores_ErroProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Grupo_Cores_Erro", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRio_Grupo_Cores_Erro As String
        Get
            Return CType(GetValue(JaltaRio_Grupo_Cores_ErroProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRio_Grupo_Cores_ErroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_SaidaProperty As DependencyProperty = DependencyProperty.Register("Mascara_Saida", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mascara_Saida As String
        Get
            Return CType(GetValue(Mascara_SaidaProperty), String)
        End Get
        Set(value As String)
            SetValue(Mascara_SaidaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_LetraProperty As DependencyProperty = DependencyProperty.Register("Tipo_Letra", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Letra As String
        Get
            Return CType(GetValue(Tipo_LetraProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_LetraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_AutomaticoProperty As DependencyProperty = DependencyProperty.Register("Foco_Automatico", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Foco_Automatico As Boolean
        Get
            Return CType(GetValue(Foco_AutomaticoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Foco_AutomaticoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_ProximoProperty As DependencyProperty = DependencyProperty.Register("Foco_Proximo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Foco_Proximo As String
        Get
            Return CType(GetValue(Foco_ProximoProperty), String)
        End Get
        Set(value As String)
            SetValue(Foco_ProximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tecla_ProximoProperty As DependencyProperty = DependencyProperty.Register("Tecla_Proximo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tecla_Proximo As String
        Get
            Return CType(GetValue(Tecla_ProximoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tecla_ProximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tecla_OKProperty As DependencyProperty = DependencyProperty.Register("Tecla_OK", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tecla_OK As String
        Get
            Return CType(GetValue(Tecla_OKProperty), String)
        End Get
        Set(value As String)
            SetValue(Tecla_OKProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_LupaProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Lupa", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tamanho_Lupa As String
        Get
            Return CType(GetValue(Tamanho_LupaProperty), String)
        End Get
        Set(value As String)
            SetValue(Tamanho_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EditavelProperty As DependencyProperty = DependencyProperty.Register("Editavel", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).IsReadOnly = Not Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Editavel As Object
        Get
            Return GetValue(EditavelProperty)
        End Get
        Set(value As Object)
            SetValue(EditavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IDProperty As DependencyProperty = DependencyProperty.Register("ID", GetType(String), GetType(JaltaRioTextBox))
    Public Property ID As String
        Get
            Return CType(GetValue(IDProperty), String)
        End Get
        Set(value As String)
            SetValue(IDProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioTextBox))
    Public Property Texto As String
        Get
            Return CType(GetValue(TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_Marca_DaguaProperty As DependencyProperty = DependencyProperty.Register("Texto_Marca_Dagua", GetType(String), GetType(JaltaRioTextBox))
    Public Property Texto_Marca_Dagua As String
        Get
            Return CType(GetValue(Texto_Marca_DaguaProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_Marca_DaguaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Somente_LeituraProperty As DependencyProperty = DependencyProperty.Register("Somente_Leitura", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).IsReadOnly = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Somente_Leitura As String
        Get
            Return CType(GetValue(Somente_LeituraProperty), String)
        End Get
        Set(value As String)
            SetValue(Somente_LeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Manter_Foco_Apos_BuscaProperty As DependencyProperty = DependencyProperty.Register("Manter_Foco_Apos_Busca", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Manter_Foco_Apos_Busca As Boolean
        Get
            Return CType(GetValue(Manter_Foco_Apos_BuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Manter_Foco_Apos_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Propriedade_PesquisaProperty As DependencyProperty = DependencyProperty.Register("Propriedade_Pesquisa", GetType(String), GetType(JaltaRioTextBox))
    Public Property Propriedade_Pesquisa As String
        Get
            Return CType(GetValue(Propriedade_PesquisaProperty), String)
        End Get
        Set(value As String)
            SetValue(Propriedade_PesquisaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BloquearProperty As DependencyProperty = DependencyProperty.Register("Bloquear", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Bloquear As Boolean
        Get
            Return CType(GetValue(BloquearProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(BloquearProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Porcentagem_Largura_DinamicaProperty As DependencyProperty = DependencyProperty.Register("Porcentagem_Largura_Dinamica", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Porcentagem_Largura_Dinamica As Double
        Get
            Return CType(GetValue(Porcentagem_Largura_DinamicaProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Porcentagem_Largura_DinamicaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Apenas_LeituraProperty As DependencyProperty = DependencyProperty.Register("Apenas_Leitura", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).IsReadOnly = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Apenas_Leitura As Object
        Get
            Return GetValue(Apenas_LeituraProperty)
        End Get
        Set(value As Object)
            SetValue(Apenas_LeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsLyingProperty As DependencyProperty = DependencyProperty.Register("IsLying", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property IsLying As Boolean
        Get
            Return CType(GetValue(IsLyingProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsLyingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhe_Sub_TabelaProperty As DependencyProperty = DependencyProperty.Register("Detalhe_Sub_Tabela", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Detalhe_Sub_Tabela As Object
        Get
            Return GetValue(Detalhe_Sub_TabelaProperty)
        End Get
        Set(value As Object)
            SetValue(Detalhe_Sub_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_LabelProperty As DependencyProperty = DependencyProperty.Register("Estilo_Label", GetType(String), GetType(JaltaRioTextBox))
    Public Property Estilo_Label As String
        Get
            Return CType(GetValue(Estilo_LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(Estilo_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PlaceholderProperty As DependencyProperty = DependencyProperty.Register("Placeholder", GetType(String), GetType(JaltaRioTextBox))
    Public Property Placeholder As String
        Get
            Return CType(GetValue(PlaceholderProperty), String)
        End Get
        Set(value As String)
            SetValue(PlaceholderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Campo_TelaProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo_Tela", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Campo_Tela As String
        Get
            Return CType(GetValue(Nome_Campo_TelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Campo_TelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsEnabledTextBoxProperty As DependencyProperty = DependencyProperty.Register("IsEnabledTextBox", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property IsEnabledTextBox As Boolean
        Get
            Return CType(GetValue(IsEnabledTextBoxProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsEnabledTextBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_Fundo_BordaProperty As DependencyProperty = DependencyProperty.Register("Estilo_Fundo_Borda", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Estilo_Fundo_Borda As Object
        Get
            Return GetValue(Estilo_Fundo_BordaProperty)
        End Get
        Set(value As Object)
            SetValue(Estilo_Fundo_BordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoMaximoTextoProperty As DependencyProperty = DependencyProperty.Register("TamanhoMaximoTexto", GetType(Double), GetType(JaltaRioTextBox))
    Public Property TamanhoMaximoTexto As Double
        Get
            Return CType(GetValue(TamanhoMaximoTextoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(TamanhoMaximoTextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoNumeroProperty As DependencyProperty = DependencyProperty.Register("TipoNumero", GetType(Object), GetType(JaltaRioTextBox))
    Public Property TipoNumero As Object
        Get
            Return GetValue(TipoNumeroProperty)
        End Get
        Set(value As Object)
            SetValue(TipoNumeroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PopupAoReceberFocoProperty As DependencyProperty = DependencyProperty.Register("PopupAoReceberFoco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property PopupAoReceberFoco As Boolean
        Get
            Return CType(GetValue(PopupAoReceberFocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PopupAoReceberFocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibirBotaoLookupProperty As DependencyProperty = DependencyProperty.Register("ExibirBotaoLookup", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property ExibirBotaoLookup As Boolean
        Get
            Return CType(GetValue(ExibirBotaoLookupProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibirBotaoLookupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AtivadoProperty As DependencyProperty = DependencyProperty.Register("Ativado", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Ativado As Boolean
        Get
            Return CType(GetValue(AtivadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AtivadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescricaoProperty As DependencyProperty = DependencyProperty.Register("Descricao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Descricao As String
        Get
            Return CType(GetValue(DescricaoProperty), String)
        End Get
        Set(value As String)
            SetValue(DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PrioridadeProperty As DependencyProperty = DependencyProperty.Register("Prioridade", GetType(String), GetType(JaltaRioTextBox))
    Public Property Prioridade As String
        Get
            Return CType(GetValue(PrioridadeProperty), String)
        End Get
        Set(value As String)
            SetValue(PrioridadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GrupoProperty As DependencyProperty = DependencyProperty.Register("Grupo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Grupo As String
        Get
            Return CType(GetValue(GrupoProperty), String)
        End Get
        Set(value As String)
            SetValue(GrupoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EtapaProperty As DependencyProperty = DependencyProperty.Register("Etapa", GetType(String), GetType(JaltaRioTextBox))
    Public Property Etapa As String
        Get
            Return CType(GetValue(EtapaProperty), String)
        End Get
        Set(value As String)
            SetValue(EtapaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaixaAltaProperty As DependencyProperty = DependencyProperty.Register("CaixaAlta", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).CharacterCasing = If(Regras_Validacao.Eh_Verdadeiro(e.NewValue), CharacterCasing.Upper, CharacterCasing.Normal)))
    Public Property CaixaAlta As Object
        Get
            Return GetValue(CaixaAltaProperty)
        End Get
        Set(value As Object)
            SetValue(CaixaAltaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoBuscaProperty As DependencyProperty = DependencyProperty.Register("TipoBusca", GetType(String), GetType(JaltaRioTextBox))
    Public Property TipoBusca As String
        Get
            Return CType(GetValue(TipoBuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoBuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Id_BuscaProperty As DependencyProperty = DependencyProperty.Register("Id_Busca", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Id_Busca As Integer
        Get
            Return CType(GetValue(Id_BuscaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Id_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StringsBasesProperty As DependencyProperty = DependencyProperty.Register("StringsBases", GetType(Object), GetType(JaltaRioTextBox))
    Public Property StringsBases As Object
        Get
            Return GetValue(StringsBasesProperty)
        End Get
        Set(value As Object)
            SetValue(StringsBasesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_BuscavelProperty As DependencyProperty = DependencyProperty.Register("Campo_Buscavel", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Campo_Buscavel As Boolean
        Get
            Return CType(GetValue(Campo_BuscavelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_BuscavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CategoriaProperty As DependencyProperty = DependencyProperty.Register("Categoria", GetType(String), GetType(JaltaRioTextBox))
    Public Property Categoria As String
        Get
            Return CType(GetValue(CategoriaProperty), String)
        End Get
        Set(value As String)
            SetValue(CategoriaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IndicacaoProperty As DependencyProperty = DependencyProperty.Register("Indicacao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Indicacao As String
        Get
            Return CType(GetValue(IndicacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(IndicacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ST_TituloProperty As DependencyProperty = DependencyProperty.Register("ST_Titulo", GetType(String), GetType(JaltaRioTextBox))
    Public Property ST_Titulo As String
        Get
            Return CType(GetValue(ST_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(ST_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AjudaProperty As DependencyProperty = DependencyProperty.Register("Ajuda", GetType(String), GetType(JaltaRioTextBox))
    Public Property Ajuda As String
        Get
            Return CType(GetValue(AjudaProperty), String)
        End Get
        Set(value As String)
            SetValue(AjudaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Binding_ChaveProperty As DependencyProperty = DependencyProperty.Register("Binding_Chave", GetType(Object), GetType(JaltaRioTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Property Binding_Chave As Object
        Get
            Return GetValue(Binding_ChaveProperty)
        End Get
        Set(value As Object)
            SetValue(Binding_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Binding_DetalheProperty As DependencyProperty = DependencyProperty.Register("Binding_Detalhe", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Binding_Detalhe As Object
        Get
            Return GetValue(Binding_DetalheProperty)
        End Get
        Set(value As Object)
            SetValue(Binding_DetalheProperty, value)
        End Set
    End Property

    ''' <summary>The value the field shows and edits (bound two-way): it is shown as the text, and the text typed goes back when the field loses the focus.</summary>
    Public Shared ReadOnly BindingProperty As DependencyProperty = DependencyProperty.Register("Binding", GetType(Object), GetType(JaltaRioTextBox),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) CType(d, JaltaRioTextBox).Text = Convert.ToString(e.NewValue)))
    Public Property Binding As Object
        Get
            Return GetValue(BindingProperty)
        End Get
        Set(value As Object)
            SetValue(BindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_BuscaProperty As DependencyProperty = DependencyProperty.Register("Campo_Busca", GetType(String), GetType(JaltaRioTextBox))
    Public Property Campo_Busca As String
        Get
            Return CType(GetValue(Campo_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_RetornoProperty As DependencyProperty = DependencyProperty.Register("Campo_Retorno", GetType(String), GetType(JaltaRioTextBox))
    Public Property Campo_Retorno As String
        Get
            Return CType(GetValue(Campo_RetornoProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_RetornoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Retorna_EntidadeProperty As DependencyProperty = DependencyProperty.Register("Retorna_Entidade", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Retorna_Entidade As Boolean
        Get
            Return CType(GetValue(Retorna_EntidadeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Retorna_EntidadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NumericoProperty As DependencyProperty = DependencyProperty.Register("Numerico", GetType(String), GetType(JaltaRioTextBox))
    Public Property Numerico As String
        Get
            Return CType(GetValue(NumericoProperty), String)
        End Get
        Set(value As String)
            SetValue(NumericoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_NumericoProperty As DependencyProperty = DependencyProperty.Register("Campo_Numerico", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Campo_Numerico As Boolean
        Get
            Return CType(GetValue(Campo_NumericoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_NumericoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Caption As String
        Get
            Return CType(GetValue(CaptionProperty), String)
        End Get
        Set(value As String)
            SetValue(CaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhes_Ordem_ServicoProperty As DependencyProperty = DependencyProperty.Register("Detalhes_Ordem_Servico", GetType(String), GetType(JaltaRioTextBox))
    Public Property Detalhes_Ordem_Servico As String
        Get
            Return CType(GetValue(Detalhes_Ordem_ServicoProperty), String)
        End Get
        Set(value As String)
            SetValue(Detalhes_Ordem_ServicoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhes_Sub_TabelaProperty As DependencyProperty = DependencyProperty.Register("Detalhes_Sub_Tabela", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, AddressOf Detalhes_Sub_Tabela_Mudou))
    Public Property Detalhes_Sub_Tabela As Object
        Get
            Return GetValue(Detalhes_Sub_TabelaProperty)
        End Get
        Set(value As Object)
            SetValue(Detalhes_Sub_TabelaProperty, value)
        End Set
    End Property

    ''' <summary>The field shows and edits the member of the detail given (Detalhes_Sub_Tabela) that Detalhes_Ordem_Servico names (Valor_Chave when none).</summary>
    Private Shared Sub Detalhes_Sub_Tabela_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioTextBox = CType(d, JaltaRioTextBox)
        If e.NewValue Is Nothing Then Return
        Dim Membro As String = If(String.IsNullOrEmpty(Campo.Detalhes_Ordem_Servico), "Valor_Chave", Campo.Detalhes_Ordem_Servico)
        Campo.SetBinding(TextProperty, New Binding(Membro) With {.Source = e.NewValue, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.LostFocus})
    End Sub

    Public Shared ReadOnly Estilo_Tamanho_Campo_BuscaProperty As DependencyProperty = DependencyProperty.Register("Estilo_Tamanho_Campo_Busca", GetType(String), GetType(JaltaRioTextBox))
    Public Property Estilo_Tamanho_Campo_Busca As String
        Get
            Return CType(GetValue(Estilo_Tamanho_Campo_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Estilo_Tamanho_Campo_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Auto_LookupProperty As DependencyProperty = DependencyProperty.Register("Auto_Lookup", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Auto_Lookup As Boolean
        Get
            Return CType(GetValue(Auto_LookupProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Auto_LookupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campos_Busca_AvancadaProperty As DependencyProperty = DependencyProperty.Register("Campos_Busca_Avancada", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Campos_Busca_Avancada As Object
        Get
            Return GetValue(Campos_Busca_AvancadaProperty)
        End Get
        Set(value As Object)
            SetValue(Campos_Busca_AvancadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Tela_Busca_AvancadaProperty As DependencyProperty = DependencyProperty.Register("Nome_Tela_Busca_Avancada", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Tela_Busca_Avancada As String
        Get
            Return CType(GetValue(Nome_Tela_Busca_AvancadaProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Tela_Busca_AvancadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_Filters_Busca_AvancadaProperty As DependencyProperty = DependencyProperty.Register("Numero_Filters_Busca_Avancada", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Numero_Filters_Busca_Avancada As Object
        Get
            Return GetValue(Numero_Filters_Busca_AvancadaProperty)
        End Get
        Set(value As Object)
            SetValue(Numero_Filters_Busca_AvancadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Width_Colunas_Busca_AvancadaProperty As DependencyProperty = DependencyProperty.Register("Width_Colunas_Busca_Avancada", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Width_Colunas_Busca_Avancada As Object
        Get
            Return GetValue(Width_Colunas_Busca_AvancadaProperty)
        End Get
        Set(value As Object)
            SetValue(Width_Colunas_Busca_AvancadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilita_HistoricoProperty As DependencyProperty = DependencyProperty.Register("Habilita_Historico", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Habilita_Historico As Boolean
        Get
            Return CType(GetValue(Habilita_HistoricoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Habilita_HistoricoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alerta_IconeProperty As DependencyProperty = DependencyProperty.Register("Alerta_Icone", GetType(String), GetType(JaltaRioTextBox))
    Public Property Alerta_Icone As String
        Get
            Return CType(GetValue(Alerta_IconeProperty), String)
        End Get
        Set(value As String)
            SetValue(Alerta_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Esconder_FocoProperty As DependencyProperty = DependencyProperty.Register("Esconder_Foco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Esconder_Foco As Boolean
        Get
            Return CType(GetValue(Esconder_FocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Esconder_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Beneath_Rectangle_BackgroundProperty As DependencyProperty = DependencyProperty.Register("Beneath_Rectangle_Background", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Beneath_Rectangle_Background As Object
        Get
            Return GetValue(Beneath_Rectangle_BackgroundProperty)
        End Get
        Set(value As Object)
            SetValue(Beneath_Rectangle_BackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Multi_LineProperty As DependencyProperty = DependencyProperty.Register("Multi_Line", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Multi_Line As Boolean
        Get
            Return CType(GetValue(Multi_LineProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Multi_LineProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validar_Requerido_GotfocusProperty As DependencyProperty = DependencyProperty.Register("Validar_Requerido_Gotfocus", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Validar_Requerido_Gotfocus As Boolean
        Get
            Return CType(GetValue(Validar_Requerido_GotfocusProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Validar_Requerido_GotfocusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AlinhamentoProperty As DependencyProperty = DependencyProperty.Register("Alinhamento", GetType(String), GetType(JaltaRioTextBox))
    Public Property Alinhamento As String
        Get
            Return CType(GetValue(AlinhamentoProperty), String)
        End Get
        Set(value As String)
            SetValue(AlinhamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_MinimoProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Minimo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tamanho_Minimo As String
        Get
            Return CType(GetValue(Tamanho_MinimoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tamanho_MinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Codigo_AutomaticoProperty As DependencyProperty = DependencyProperty.Register("Codigo_Automatico", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Codigo_Automatico As Boolean
        Get
            Return CType(GetValue(Codigo_AutomaticoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Codigo_AutomaticoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LegendaProperty As DependencyProperty = DependencyProperty.Register("Legenda", GetType(String), GetType(JaltaRioTextBox))
    Public Property Legenda As String
        Get
            Return CType(GetValue(LegendaProperty), String)
        End Get
        Set(value As String)
            SetValue(LegendaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_ControleProperty As DependencyProperty = DependencyProperty.Register("Tipo_Controle", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Controle As String
        Get
            Return CType(GetValue(Tipo_ControleProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_ControleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelecionarAlturaLegendaAutomaticamenteProperty As DependencyProperty = DependencyProperty.Register("SelecionarAlturaLegendaAutomaticamente", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property SelecionarAlturaLegendaAutomaticamente As Boolean
        Get
            Return CType(GetValue(SelecionarAlturaLegendaAutomaticamenteProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SelecionarAlturaLegendaAutomaticamenteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Visibility_Button_LupaProperty As DependencyProperty = DependencyProperty.Register("Padrao_Visibility_Button_Lupa", GetType(String), GetType(JaltaRioTextBox))
    Public Property Padrao_Visibility_Button_Lupa As String
        Get
            Return CType(GetValue(Padrao_Visibility_Button_LupaProperty), String)
        End Get
        Set(value As String)
            SetValue(Padrao_Visibility_Button_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Visibility_RowsCharacters_BarInferiorProperty As DependencyProperty = DependencyProperty.Register("Padrao_Visibility_RowsCharacters_BarInferior", GetType(String), GetType(JaltaRioTextBox))
    Public Property Padrao_Visibility_RowsCharacters_BarInferior As String
        Get
            Return CType(GetValue(Padrao_Visibility_RowsCharacters_BarInferiorProperty), String)
        End Get
        Set(value As String)
            SetValue(Padrao_Visibility_RowsCharacters_BarInferiorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsManipulacaoTextoAutomaticaProperty As DependencyProperty = DependencyProperty.Register("IsManipulacaoTextoAutomatica", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property IsManipulacaoTextoAutomatica As Boolean
        Get
            Return CType(GetValue(IsManipulacaoTextoAutomaticaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsManipulacaoTextoAutomaticaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_MaximoProperty As DependencyProperty = DependencyProperty.Register("Valor_Maximo", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Valor_Maximo As Integer
        Get
            Return CType(GetValue(Valor_MaximoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Valor_MaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsTextoPequenoGeralProperty As DependencyProperty = DependencyProperty.Register("IsTextoPequenoGeral", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property IsTextoPequenoGeral As Boolean
        Get
            Return CType(GetValue(IsTextoPequenoGeralProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsTextoPequenoGeralProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ReadOnlyProperty As DependencyProperty = DependencyProperty.Register("ReadOnly", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).IsReadOnly = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property [ReadOnly] As Object
        Get
            Return GetValue(ReadOnlyProperty)
        End Get
        Set(value As Object)
            SetValue(ReadOnlyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tabulacao_TipoProperty As DependencyProperty = DependencyProperty.Register("Tabulacao_Tipo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tabulacao_Tipo As String
        Get
            Return CType(GetValue(Tabulacao_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tabulacao_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Condicao_HabilitadoProperty As DependencyProperty = DependencyProperty.Register("Condicao_Habilitado", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Condicao_Habilitado As Boolean
        Get
            Return CType(GetValue(Condicao_HabilitadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Condicao_HabilitadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Humanizer_OriginalProperty As DependencyProperty = DependencyProperty.Register("Humanizer_Original", GetType(String), GetType(JaltaRioTextBox))
    Public Property Humanizer_Original As String
        Get
            Return CType(GetValue(Humanizer_OriginalProperty), String)
        End Get
        Set(value As String)
            SetValue(Humanizer_OriginalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Humanizer_ModoProperty As DependencyProperty = DependencyProperty.Register("Humanizer_Modo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Humanizer_Modo As String
        Get
            Return CType(GetValue(Humanizer_ModoProperty), String)
        End Get
        Set(value As String)
            SetValue(Humanizer_ModoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_NumericoProperty As DependencyProperty = DependencyProperty.Register("Text_Numerico", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Text_Numerico As Boolean
        Get
            Return CType(GetValue(Text_NumericoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Text_NumericoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Classe_Relacao_Mestre_DetalheProperty As DependencyProperty = DependencyProperty.Register("Nome_Classe_Relacao_Mestre_Detalhe", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Classe_Relacao_Mestre_Detalhe As String
        Get
            Return CType(GetValue(Nome_Classe_Relacao_Mestre_DetalheProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Classe_Relacao_Mestre_DetalheProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validar_ExistProperty As DependencyProperty = DependencyProperty.Register("Validar_Exist", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Validar_Exist As Boolean
        Get
            Return CType(GetValue(Validar_ExistProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Validar_ExistProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Filtro_MaxLengthProperty As DependencyProperty = DependencyProperty.Register("Filtro_MaxLength", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Filtro_MaxLength As Integer
        Get
            Return CType(GetValue(Filtro_MaxLengthProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Filtro_MaxLengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VerificaFocoProperty As DependencyProperty = DependencyProperty.Register("VerificaFoco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property VerificaFoco As Boolean
        Get
            Return CType(GetValue(VerificaFocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(VerificaFocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Name_LabelProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Name_Label", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostrar_Name_Label As Boolean
        Get
            Return CType(GetValue(Mostrar_Name_LabelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Name_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Char_Count_WidthProperty As DependencyProperty = DependencyProperty.Register("Char_Count_Width", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Char_Count_Width As Double
        Get
            Return CType(GetValue(Char_Count_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Char_Count_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(JaltaRioTextBox))
    Public Property Header As String
        Get
            Return CType(GetValue(HeaderProperty), String)
        End Get
        Set(value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColProperty As DependencyProperty = DependencyProperty.Register("Col", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Col As Integer
        Get
            Return CType(GetValue(ColProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(ColProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RowProperty As DependencyProperty = DependencyProperty.Register("Row", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Row As Integer
        Get
            Return CType(GetValue(RowProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(RowProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Col_SpanProperty As DependencyProperty = DependencyProperty.Register("Col_Span", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Col_Span As Integer
        Get
            Return CType(GetValue(Col_SpanProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Col_SpanProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Modo_BuscaProperty As DependencyProperty = DependencyProperty.Register("Modo_Busca", GetType(String), GetType(JaltaRioTextBox))
    Public Property Modo_Busca As String
        Get
            Return CType(GetValue(Modo_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Modo_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Background_LupaProperty As DependencyProperty = DependencyProperty.Register("Background_Lupa", GetType(String), GetType(JaltaRioTextBox))
    Public Property Background_Lupa As String
        Get
            Return CType(GetValue(Background_LupaProperty), String)
        End Get
        Set(value As String)
            SetValue(Background_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SalvarProperty As DependencyProperty = DependencyProperty.Register("Salvar", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Salvar As Boolean
        Get
            Return CType(GetValue(SalvarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Sem_FocoProperty As DependencyProperty = DependencyProperty.Register("Sem_Foco", GetType(String), GetType(JaltaRioTextBox))
    Public Property Sem_Foco As String
        Get
            Return CType(GetValue(Sem_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Sem_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_LupaProperty As DependencyProperty = DependencyProperty.Register("Botao_Lupa", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Botao_Lupa As Boolean
        Get
            Return CType(GetValue(Botao_LupaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Botao_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_Auto_CompleteProperty As DependencyProperty = DependencyProperty.Register("Texto_Auto_Complete", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Texto_Auto_Complete As Object
        Get
            Return GetValue(Texto_Auto_CompleteProperty)
        End Get
        Set(value As Object)
            SetValue(Texto_Auto_CompleteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioFontSizeProperty As DependencyProperty = DependencyProperty.Register("JaltaRioFontSize", GetType(Double), GetType(JaltaRioTextBox))
    Public Property JaltaRioFontSize As Double
        Get
            Return CType(GetValue(JaltaRioFontSizeProperty), Double)
        End Get
        Set(value As Double)
            SetValue(JaltaRioFontSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioFontWeightProperty As DependencyProperty = DependencyProperty.Register("JaltaRioFontWeight", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRioFontWeight As String
        Get
            Return CType(GetValue(JaltaRioFontWeightProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioFontWeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelDistanciaProperty As DependencyProperty = DependencyProperty.Register("LabelDistancia", GetType(String), GetType(JaltaRioTextBox))
    Public Property LabelDistancia As String
        Get
            Return CType(GetValue(LabelDistanciaProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelDistanciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTextProperty As DependencyProperty = DependencyProperty.Register("JaltaRioText", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRioText As String
        Get
            Return CType(GetValue(JaltaRioTextProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LupaFocoProperty As DependencyProperty = DependencyProperty.Register("LupaFoco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property LupaFoco As Boolean
        Get
            Return CType(GetValue(LupaFocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(LupaFocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioControlNomeWidthProperty As DependencyProperty = DependencyProperty.Register("JaltaRioControlNomeWidth", GetType(Double), GetType(JaltaRioTextBox))
    Public Property JaltaRioControlNomeWidth As Double
        Get
            Return CType(GetValue(JaltaRioControlNomeWidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(JaltaRioControlNomeWidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EnabledStateTriggerProperty As DependencyProperty = DependencyProperty.Register("EnabledStateTrigger", GetType(Object), GetType(JaltaRioTextBox))
    Public Property EnabledStateTrigger As Object
        Get
            Return GetValue(EnabledStateTriggerProperty)
        End Get
        Set(value As Object)
            SetValue(EnabledStateTriggerProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTextBoxTypeProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTextBoxType", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRioTextBoxType As String
        Get
            Return CType(GetValue(JaltaRioTextBoxTypeProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTextBoxTypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ZoomProperty As DependencyProperty = DependencyProperty.Register("Zoom", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Zoom As Boolean
        Get
            Return CType(GetValue(ZoomProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ZoomProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tem_BotaoProperty As DependencyProperty = DependencyProperty.Register("Tem_Botao", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Tem_Botao As Boolean
        Get
            Return CType(GetValue(Tem_BotaoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Tem_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lupa_FixaProperty As DependencyProperty = DependencyProperty.Register("Lupa_Fixa", GetType(String), GetType(JaltaRioTextBox))
    Public Property Lupa_Fixa As String
        Get
            Return CType(GetValue(Lupa_FixaProperty), String)
        End Get
        Set(value As String)
            SetValue(Lupa_FixaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaskProperty As DependencyProperty = DependencyProperty.Register("Mask", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mask As String
        Get
            Return CType(GetValue(MaskProperty), String)
        End Get
        Set(value As String)
            SetValue(MaskProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaskTypeProperty As DependencyProperty = DependencyProperty.Register("MaskType", GetType(String), GetType(JaltaRioTextBox))
    Public Property MaskType As String
        Get
            Return CType(GetValue(MaskTypeProperty), String)
        End Get
        Set(value As String)
            SetValue(MaskTypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NotificationOptionsProperty As DependencyProperty = DependencyProperty.Register("NotificationOptions", GetType(String), GetType(JaltaRioTextBox))
    Public Property NotificationOptions As String
        Get
            Return CType(GetValue(NotificationOptionsProperty), String)
        End Get
        Set(value As String)
            SetValue(NotificationOptionsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Is_BuscaProperty As DependencyProperty = DependencyProperty.Register("Is_Busca", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Is_Busca As Boolean
        Get
            Return CType(GetValue(Is_BuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Is_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Forcar_Caixa_AltaProperty As DependencyProperty = DependencyProperty.Register("Forcar_Caixa_Alta", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).CharacterCasing = If(Regras_Validacao.Eh_Verdadeiro(e.NewValue), CharacterCasing.Upper, CharacterCasing.Normal)))
    Public Property Forcar_Caixa_Alta As Object
        Get
            Return GetValue(Forcar_Caixa_AltaProperty)
        End Get
        Set(value As Object)
            SetValue(Forcar_Caixa_AltaProperty, value)
        End Set
    End Property

    ''' <summary>The value typed keeps the type of the number the screen gave (Regras_Numericas.No_Tipo_De), so it goes back to the screen's member.</summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(JaltaRioTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Nothing,
                                                                                           Function(d, Valor) Regras_Numericas.No_Tipo_De(Valor, d.GetValue(ValueProperty))))
    Public Property Value As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_TipBoxProperty As DependencyProperty = DependencyProperty.Register("Texto_TipBox", GetType(String), GetType(JaltaRioTextBox))
    Public Property Texto_TipBox As String
        Get
            Return CType(GetValue(Texto_TipBoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_TipBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabStopProperty As DependencyProperty = DependencyProperty.Register("TabStop", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property TabStop As Boolean
        Get
            Return CType(GetValue(TabStopProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TabStopProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Carregar_AutomaticamenteProperty As DependencyProperty = DependencyProperty.Register("Carregar_Automaticamente", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Carregar_Automaticamente As Boolean
        Get
            Return CType(GetValue(Carregar_AutomaticamenteProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Carregar_AutomaticamenteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Masked_TextBoxProperty As DependencyProperty = DependencyProperty.Register("Masked_TextBox", GetType(String), GetType(JaltaRioTextBox))
    Public Property Masked_TextBox As String
        Get
            Return CType(GetValue(Masked_TextBoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Masked_TextBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_Somente_NumerosProperty As DependencyProperty = DependencyProperty.Register("Mascara_Somente_Numeros", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mascara_Somente_Numeros As Boolean
        Get
            Return CType(GetValue(Mascara_Somente_NumerosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mascara_Somente_NumerosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Maximo_CaracteresProperty As DependencyProperty = DependencyProperty.Register("Maximo_Caracteres", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, TextBox).MaxLength = CInt(e.NewValue)))
    Public Property Maximo_Caracteres As Object
        Get
            Return GetValue(Maximo_CaracteresProperty)
        End Get
        Set(value As Object)
            SetValue(Maximo_CaracteresProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_LeituraProperty As DependencyProperty = DependencyProperty.Register("Padrao_Leitura", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Padrao_Leitura As Boolean
        Get
            Return CType(GetValue(Padrao_LeituraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Padrao_LeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_MaxLengthProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_MaxLength", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, TextBox).MaxLength = CInt(e.NewValue)))
    Public Property JaltaRio_MaxLength As Object
        Get
            Return GetValue(JaltaRio_MaxLengthProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRio_MaxLengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_PyconProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Pycon", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mensagem_Pycon As String
        Get
            Return CType(GetValue(Mensagem_PyconProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_PyconProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTextBoxTipoProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTextBoxTipo", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRioTextBoxTipo As String
        Get
            Return CType(GetValue(JaltaRioTextBoxTipoProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTextBoxTipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextFieldParameterProperty As DependencyProperty = DependencyProperty.Register("TextFieldParameter", GetType(String), GetType(JaltaRioTextBox))
    Public Property TextFieldParameter As String
        Get
            Return CType(GetValue(TextFieldParameterProperty), String)
        End Get
        Set(value As String)
            SetValue(TextFieldParameterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alerta_ToolTipProperty As DependencyProperty = DependencyProperty.Register("Alerta_ToolTip", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Alerta_ToolTip As Object
        Get
            Return GetValue(Alerta_ToolTipProperty)
        End Get
        Set(value As Object)
            SetValue(Alerta_ToolTipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alerta_ToolTipTemplateProperty As DependencyProperty = DependencyProperty.Register("Alerta_ToolTipTemplate", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Alerta_ToolTipTemplate As Object
        Get
            Return GetValue(Alerta_ToolTipTemplateProperty)
        End Get
        Set(value As Object)
            SetValue(Alerta_ToolTipTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StyleUniqueKeyProperty As DependencyProperty = DependencyProperty.Register("StyleUniqueKey", GetType(String), GetType(JaltaRioTextBox))
    Public Property StyleUniqueKey As String
        Get
            Return CType(GetValue(StyleUniqueKeyProperty), String)
        End Get
        Set(value As String)
            SetValue(StyleUniqueKeyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsButtonLupaEnabledProperty As DependencyProperty = DependencyProperty.Register("IsButtonLupaEnabled", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property IsButtonLupaEnabled As Boolean
        Get
            Return CType(GetValue(IsButtonLupaEnabledProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsButtonLupaEnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly WatermarkProperty As DependencyProperty = DependencyProperty.Register("Watermark", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Watermark As Object
        Get
            Return GetValue(WatermarkProperty)
        End Get
        Set(value As Object)
            SetValue(WatermarkProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SiglaProperty As DependencyProperty = DependencyProperty.Register("Sigla", GetType(String), GetType(JaltaRioTextBox))
    Public Property Sigla As String
        Get
            Return CType(GetValue(SiglaProperty), String)
        End Get
        Set(value As String)
            SetValue(SiglaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MascaraTypeProperty As DependencyProperty = DependencyProperty.Register("MascaraType", GetType(String), GetType(JaltaRioTextBox))
    Public Property MascaraType As String
        Get
            Return CType(GetValue(MascaraTypeProperty), String)
        End Get
        Set(value As String)
            SetValue(MascaraTypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaracteresValidosProperty As DependencyProperty = DependencyProperty.Register("CaracteresValidos", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property CaracteresValidos As Integer
        Get
            Return CType(GetValue(CaracteresValidosProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(CaracteresValidosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_LupaProperty As DependencyProperty = DependencyProperty.Register("Tipo_Lupa", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Lupa As String
        Get
            Return CType(GetValue(Tipo_LupaProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_TipoProperty As DependencyProperty = DependencyProperty.Register("Mascara_Tipo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mascara_Tipo As String
        Get
            Return CType(GetValue(Mascara_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(Mascara_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Projecao_FiliaisProperty As DependencyProperty = DependencyProperty.Register("Projecao_Filiais", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Projecao_Filiais As Boolean
        Get
            Return CType(GetValue(Projecao_FiliaisProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Projecao_FiliaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectionColorProperty As DependencyProperty = DependencyProperty.Register("SelectionColor", GetType(String), GetType(JaltaRioTextBox))
    Public Property SelectionColor As String
        Get
            Return CType(GetValue(SelectionColorProperty), String)
        End Get
        Set(value As String)
            SetValue(SelectionColorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NavegaPorEntersProperty As DependencyProperty = DependencyProperty.Register("NavegaPorEnters", GetType(String), GetType(JaltaRioTextBox))
    Public Property NavegaPorEnters As String
        Get
            Return CType(GetValue(NavegaPorEntersProperty), String)
        End Get
        Set(value As String)
            SetValue(NavegaPorEntersProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_Maximo_CaracteresProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Maximo_Caracteres", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Tamanho_Maximo_Caracteres As Double
        Get
            Return CType(GetValue(Tamanho_Maximo_CaracteresProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Tamanho_Maximo_CaracteresProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoFormatacaoProperty As DependencyProperty = DependencyProperty.Register("TipoFormatacao", GetType(String), GetType(JaltaRioTextBox))
    Public Property TipoFormatacao As String
        Get
            Return CType(GetValue(TipoFormatacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoFormatacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RotuloProperty As DependencyProperty = DependencyProperty.Register("Rotulo", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Rotulo As String
        Get
            Return CType(GetValue(RotuloProperty), String)
        End Get
        Set(value As String)
            SetValue(RotuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_PadraoProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Padrao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mensagem_Padrao As String
        Get
            Return CType(GetValue(Mensagem_PadraoProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_PadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Posicao_MSG_ColadaProperty As DependencyProperty = DependencyProperty.Register("Posicao_MSG_Colada", GetType(String), GetType(JaltaRioTextBox))
    Public Property Posicao_MSG_Colada As String
        Get
            Return CType(GetValue(Posicao_MSG_ColadaProperty), String)
        End Get
        Set(value As String)
            SetValue(Posicao_MSG_ColadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_RemovidoProperty As DependencyProperty = DependencyProperty.Register("Texto_Removido", GetType(String), GetType(JaltaRioTextBox))
    Public Property Texto_Removido As String
        Get
            Return CType(GetValue(Texto_RemovidoProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_RemovidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CampoProperty As DependencyProperty = DependencyProperty.Register("Campo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Campo As String
        Get
            Return CType(GetValue(CampoProperty), String)
        End Get
        Set(value As String)
            SetValue(CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Auto_SizeProperty As DependencyProperty = DependencyProperty.Register("Auto_Size", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Auto_Size As Boolean
        Get
            Return CType(GetValue(Auto_SizeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Auto_SizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Permitir_Mudar_ValorProperty As DependencyProperty = DependencyProperty.Register("Permitir_Mudar_Valor", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Permitir_Mudar_Valor As Boolean
        Get
            Return CType(GetValue(Permitir_Mudar_ValorProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Permitir_Mudar_ValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Fonte_Tamanho", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Fonte_Tamanho As Double
        Get
            Return CType(GetValue(Fonte_TamanhoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Fonte_TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ordem_XProperty As DependencyProperty = DependencyProperty.Register("Ordem_X", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Ordem_X As Integer
        Get
            Return CType(GetValue(Ordem_XProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Ordem_XProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ordem_YProperty As DependencyProperty = DependencyProperty.Register("Ordem_Y", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Ordem_Y As Integer
        Get
            Return CType(GetValue(Ordem_YProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Ordem_YProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PodeTerFocoProperty As DependencyProperty = DependencyProperty.Register("PodeTerFoco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property PodeTerFoco As Boolean
        Get
            Return CType(GetValue(PodeTerFocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PodeTerFocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CasasDecimaisProperty As DependencyProperty = DependencyProperty.Register("CasasDecimais", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property CasasDecimais As Integer
        Get
            Return CType(GetValue(CasasDecimaisProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(CasasDecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorMaximoProperty As DependencyProperty = DependencyProperty.Register("ValorMaximo", GetType(Double), GetType(JaltaRioTextBox))
    Public Property ValorMaximo As Double
        Get
            Return CType(GetValue(ValorMaximoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(ValorMaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AlteraCorSePreenchidoProperty As DependencyProperty = DependencyProperty.Register("AlteraCorSePreenchido", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property AlteraCorSePreenchido As Boolean
        Get
            Return CType(GetValue(AlteraCorSePreenchidoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AlteraCorSePreenchidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibicaoItalicoProperty As DependencyProperty = DependencyProperty.Register("ExibicaoItalico", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property ExibicaoItalico As Boolean
        Get
            Return CType(GetValue(ExibicaoItalicoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibicaoItalicoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorBindProperty As DependencyProperty = DependencyProperty.Register("ValorBind", GetType(Object), GetType(JaltaRioTextBox))
    Public Property ValorBind As Object
        Get
            Return GetValue(ValorBindProperty)
        End Get
        Set(value As Object)
            SetValue(ValorBindProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibirInplaceHelpProperty As DependencyProperty = DependencyProperty.Register("ExibirInplaceHelp", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property ExibirInplaceHelp As Boolean
        Get
            Return CType(GetValue(ExibirInplaceHelpProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibirInplaceHelpProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoInplaceHelpProperty As DependencyProperty = DependencyProperty.Register("TextoInplaceHelp", GetType(String), GetType(JaltaRioTextBox))
    Public Property TextoInplaceHelp As String
        Get
            Return CType(GetValue(TextoInplaceHelpProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoInplaceHelpProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Min_LengthProperty As DependencyProperty = DependencyProperty.Register("Min_Length", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Min_Length As Integer
        Get
            Return CType(GetValue(Min_LengthProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Min_LengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Tradutor_ChaveProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Tradutor_Chave", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRio_Tradutor_Chave As String
        Get
            Return CType(GetValue(JaltaRio_Tradutor_ChaveProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRio_Tradutor_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTela_Acoplada_Retorno_NextProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTela_Acoplada_Retorno_Next", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRioTela_Acoplada_Retorno_Next As String
        Get
            Return CType(GetValue(JaltaRioTela_Acoplada_Retorno_NextProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTela_Acoplada_Retorno_NextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTela_Acoplada_FocusProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTela_Acoplada_Focus", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property JaltaRioTela_Acoplada_Focus As Boolean
        Get
            Return CType(GetValue(JaltaRioTela_Acoplada_FocusProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JaltaRioTela_Acoplada_FocusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_MarginProperty As DependencyProperty = DependencyProperty.Register("Text_Margin", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Text_Margin As Object
        Get
            Return GetValue(Text_MarginProperty)
        End Get
        Set(value As Object)
            SetValue(Text_MarginProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_PesquisaProperty As DependencyProperty = DependencyProperty.Register("Valor_Pesquisa", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Valor_Pesquisa As Object
        Get
            Return GetValue(Valor_PesquisaProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_PesquisaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RequireProperty As DependencyProperty = DependencyProperty.Register("Require", GetType(String), GetType(JaltaRioTextBox))
    Public Property Require As String
        Get
            Return CType(GetValue(RequireProperty), String)
        End Get
        Set(value As String)
            SetValue(RequireProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_Caixas_BuscaProperty As DependencyProperty = DependencyProperty.Register("Numero_Caixas_Busca", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Numero_Caixas_Busca As Integer
        Get
            Return CType(GetValue(Numero_Caixas_BuscaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_Caixas_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_LabelProperty As DependencyProperty = DependencyProperty.Register("Titulo_Label", GetType(String), GetType(JaltaRioTextBox))
    Public Property Titulo_Label As String
        Get
            Return CType(GetValue(Titulo_LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(Titulo_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly E_BuscaProperty As DependencyProperty = DependencyProperty.Register("E_Busca", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property E_Busca As Boolean
        Get
            Return CType(GetValue(E_BuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(E_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly a_Numero_casas_inteirasProperty As DependencyProperty = DependencyProperty.Register("a_Numero_casas_inteiras", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property a_Numero_casas_inteiras As Integer
        Get
            Return CType(GetValue(a_Numero_casas_inteirasProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(a_Numero_casas_inteirasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alinhamento_Interno_TextoProperty As DependencyProperty = DependencyProperty.Register("Alinhamento_Interno_Texto", GetType(String), GetType(JaltaRioTextBox))
    Public Property Alinhamento_Interno_Texto As String
        Get
            Return CType(GetValue(Alinhamento_Interno_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Alinhamento_Interno_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Efeito_Dropshadow_Na_Caixa_de_TextoProperty As DependencyProperty = DependencyProperty.Register("Efeito_Dropshadow_Na_Caixa_de_Texto", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Efeito_Dropshadow_Na_Caixa_de_Texto As Boolean
        Get
            Return CType(GetValue(Efeito_Dropshadow_Na_Caixa_de_TextoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Efeito_Dropshadow_Na_Caixa_de_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_BuscaProperty As DependencyProperty = DependencyProperty.Register("Tipo_Busca", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Busca As String
        Get
            Return CType(GetValue(Tipo_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DicaProperty As DependencyProperty = DependencyProperty.Register("Dica", GetType(String), GetType(JaltaRioTextBox))
    Public Property Dica As String
        Get
            Return CType(GetValue(DicaProperty), String)
        End Get
        Set(value As String)
            SetValue(DicaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Botao_LimparProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Botao_Limpar", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostrar_Botao_Limpar As Boolean
        Get
            Return CType(GetValue(Mostrar_Botao_LimparProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Botao_LimparProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_BotaoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Botao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Botao As String
        Get
            Return CType(GetValue(Tipo_BotaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_EscritaProperty As DependencyProperty = DependencyProperty.Register("Tipo_Escrita", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Escrita As String
        Get
            Return CType(GetValue(Tipo_EscritaProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_EscritaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numeros_InteirosProperty As DependencyProperty = DependencyProperty.Register("Numeros_Inteiros", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Numeros_Inteiros As Boolean
        Get
            Return CType(GetValue(Numeros_InteirosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Numeros_InteirosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly jaltario_lupa_visivelProperty As DependencyProperty = DependencyProperty.Register("jaltario_lupa_visivel", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property jaltario_lupa_visivel As String
        Get
            Return CType(GetValue(jaltario_lupa_visivelProperty), String)
        End Get
        Set(value As String)
            SetValue(jaltario_lupa_visivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_IgnoraAtalhoProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_IgnoraAtalho", GetType(Object), GetType(JaltaRioTextBox))
    Public Property JaltaRio_IgnoraAtalho As Object
        Get
            Return GetValue(JaltaRio_IgnoraAtalhoProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRio_IgnoraAtalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ByNumProperty As DependencyProperty = DependencyProperty.Register("ByNum", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property ByNum As Boolean
        Get
            Return CType(GetValue(ByNumProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ByNumProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_TextoProperty As DependencyProperty = DependencyProperty.Register("Label_Texto", GetType(String), GetType(JaltaRioTextBox))
    Public Property Label_Texto As String
        Get
            Return CType(GetValue(Label_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RaiseClickCaixaAltaEventOnLostFocusProperty As DependencyProperty = DependencyProperty.Register("RaiseClickCaixaAltaEventOnLostFocus", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property RaiseClickCaixaAltaEventOnLostFocus As Boolean
        Get
            Return CType(GetValue(RaiseClickCaixaAltaEventOnLostFocusProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(RaiseClickCaixaAltaEventOnLostFocusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RaiseClickLupaEventOnLostFocusProperty As DependencyProperty = DependencyProperty.Register("RaiseClickLupaEventOnLostFocus", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property RaiseClickLupaEventOnLostFocus As Boolean
        Get
            Return CType(GetValue(RaiseClickLupaEventOnLostFocusProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(RaiseClickLupaEventOnLostFocusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NumircapProperty As DependencyProperty = DependencyProperty.Register("Numircap", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Numircap As Integer
        Get
            Return CType(GetValue(NumircapProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(NumircapProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoBindingProperty As DependencyProperty = DependencyProperty.Register("TextoBinding", GetType(Object), GetType(JaltaRioTextBox))
    Public Property TextoBinding As Object
        Get
            Return GetValue(TextoBindingProperty)
        End Get
        Set(value As Object)
            SetValue(TextoBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_LupaProperty As DependencyProperty = DependencyProperty.Register("Mostra_Lupa", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Mostra_Lupa As Object
        Get
            Return GetValue(Mostra_LupaProperty)
        End Get
        Set(value As Object)
            SetValue(Mostra_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Incluir_Botao_LupaProperty As DependencyProperty = DependencyProperty.Register("Incluir_Botao_Lupa", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Incluir_Botao_Lupa As Boolean
        Get
            Return CType(GetValue(Incluir_Botao_LupaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Incluir_Botao_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_ValidacaoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Validacao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Validacao As String
        Get
            Return CType(GetValue(Tipo_ValidacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_ValidacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Indica_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Indica_Obrigatorio", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Indica_Obrigatorio As Boolean
        Get
            Return CType(GetValue(Indica_ObrigatorioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Indica_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Proximo_ControleProperty As DependencyProperty = DependencyProperty.Register("Foco_Proximo_Controle", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Foco_Proximo_Controle As Boolean
        Get
            Return CType(GetValue(Foco_Proximo_ControleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Foco_Proximo_ControleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Controle_AnteriorProperty As DependencyProperty = DependencyProperty.Register("Foco_Controle_Anterior", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Foco_Controle_Anterior As Object
        Get
            Return GetValue(Foco_Controle_AnteriorProperty)
        End Get
        Set(value As Object)
            SetValue(Foco_Controle_AnteriorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_SugestaoProperty As DependencyProperty = DependencyProperty.Register("Texto_Sugestao", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Texto_Sugestao As Object
        Get
            Return GetValue(Texto_SugestaoProperty)
        End Get
        Set(value As Object)
            SetValue(Texto_SugestaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Botao_RemoverProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Botao_Remover", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostrar_Botao_Remover As Boolean
        Get
            Return CType(GetValue(Mostrar_Botao_RemoverProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Botao_RemoverProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tabela_RelacionadaProperty As DependencyProperty = DependencyProperty.Register("Tabela_Relacionada", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tabela_Relacionada As String
        Get
            Return CType(GetValue(Tabela_RelacionadaProperty), String)
        End Get
        Set(value As String)
            SetValue(Tabela_RelacionadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Relacao_DetailProperty As DependencyProperty = DependencyProperty.Register("Relacao_Detail", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, AddressOf Detalhes_Sub_Tabela_Mudou))
    Public Property Relacao_Detail As Object
        Get
            Return GetValue(Relacao_DetailProperty)
        End Get
        Set(value As Object)
            SetValue(Relacao_DetailProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Relacionado_Tabela_DetalheProperty As DependencyProperty = DependencyProperty.Register("Campo_Relacionado_Tabela_Detalhe", GetType(String), GetType(JaltaRioTextBox))
    Public Property Campo_Relacionado_Tabela_Detalhe As String
        Get
            Return CType(GetValue(Campo_Relacionado_Tabela_DetalheProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Relacionado_Tabela_DetalheProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ControlTemplate_MascaraProperty As DependencyProperty = DependencyProperty.Register("ControlTemplate_Mascara", GetType(Object), GetType(JaltaRioTextBox))
    Public Property ControlTemplate_Mascara As Object
        Get
            Return GetValue(ControlTemplate_MascaraProperty)
        End Get
        Set(value As Object)
            SetValue(ControlTemplate_MascaraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Display_NameProperty As DependencyProperty = DependencyProperty.Register("Display_Name", GetType(String), GetType(JaltaRioTextBox))
    Public Property Display_Name As String
        Get
            Return CType(GetValue(Display_NameProperty), String)
        End Get
        Set(value As String)
            SetValue(Display_NameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_Erro_VisivelProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_Visivel", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mensagem_Erro_Visivel As Boolean
        Get
            Return CType(GetValue(Mensagem_Erro_VisivelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mensagem_Erro_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_InicialProperty As DependencyProperty = DependencyProperty.Register("Foco_Inicial", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Foco_Inicial As Boolean
        Get
            Return CType(GetValue(Foco_InicialProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Foco_InicialProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tabela_BoxProperty As DependencyProperty = DependencyProperty.Register("Tabela_Box", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tabela_Box As String
        Get
            Return CType(GetValue(Tabela_BoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Tabela_BoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_BoxProperty As DependencyProperty = DependencyProperty.Register("Coluna_Box", GetType(String), GetType(JaltaRioTextBox))
    Public Property Coluna_Box As String
        Get
            Return CType(GetValue(Coluna_BoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Coluna_BoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Label_SeparadoProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Label_Separado", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostrar_Label_Separado As Boolean
        Get
            Return CType(GetValue(Mostrar_Label_SeparadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Label_SeparadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_Em_CimaProperty As DependencyProperty = DependencyProperty.Register("Label_Em_Cima", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Label_Em_Cima As Boolean
        Get
            Return CType(GetValue(Label_Em_CimaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Label_Em_CimaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Name_Como_LabelProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Name_Como_Label", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostrar_Name_Como_Label As Boolean
        Get
            Return CType(GetValue(Mostrar_Name_Como_LabelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Name_Como_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register("Image", GetType(String), GetType(JaltaRioTextBox))
    Public Property Image As String
        Get
            Return CType(GetValue(ImageProperty), String)
        End Get
        Set(value As String)
            SetValue(ImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Image_WidthProperty As DependencyProperty = DependencyProperty.Register("Image_Width", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Image_Width As Double
        Get
            Return CType(GetValue(Image_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Image_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_Changed_DelayProperty As DependencyProperty = DependencyProperty.Register("Text_Changed_Delay", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Text_Changed_Delay As Integer
        Get
            Return CType(GetValue(Text_Changed_DelayProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Text_Changed_DelayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Filtrar_Somente_NumerosProperty As DependencyProperty = DependencyProperty.Register("Filtrar_Somente_Numeros", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Filtrar_Somente_Numeros As Boolean
        Get
            Return CType(GetValue(Filtrar_Somente_NumerosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Filtrar_Somente_NumerosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescriptionProperty As DependencyProperty = DependencyProperty.Register("Description", GetType(String), GetType(JaltaRioTextBox))
    Public Property Description As String
        Get
            Return CType(GetValue(DescriptionProperty), String)
        End Get
        Set(value As String)
            SetValue(DescriptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JumpToNextControlWhenEnterIsPressedProperty As DependencyProperty = DependencyProperty.Register("JumpToNextControlWhenEnterIsPressed", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property JumpToNextControlWhenEnterIsPressed As Boolean
        Get
            Return CType(GetValue(JumpToNextControlWhenEnterIsPressedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JumpToNextControlWhenEnterIsPressedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LetraMaiusculaProperty As DependencyProperty = DependencyProperty.Register("LetraMaiuscula", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).CharacterCasing = If(Regras_Validacao.Eh_Verdadeiro(e.NewValue), CharacterCasing.Upper, CharacterCasing.Normal)))
    Public Property LetraMaiuscula As Object
        Get
            Return GetValue(LetraMaiusculaProperty)
        End Get
        Set(value As Object)
            SetValue(LetraMaiusculaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MensagemQuandoConteudoInvalidoProperty As DependencyProperty = DependencyProperty.Register("MensagemQuandoConteudoInvalido", GetType(String), GetType(JaltaRioTextBox))
    Public Property MensagemQuandoConteudoInvalido As String
        Get
            Return CType(GetValue(MensagemQuandoConteudoInvalidoProperty), String)
        End Get
        Set(value As String)
            SetValue(MensagemQuandoConteudoInvalidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MyToolTipStyleProperty As DependencyProperty = DependencyProperty.Register("MyToolTipStyle", GetType(String), GetType(JaltaRioTextBox))
    Public Property MyToolTipStyle As String
        Get
            Return CType(GetValue(MyToolTipStyleProperty), String)
        End Get
        Set(value As String)
            SetValue(MyToolTipStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(JaltaRioTextBox))
    Public Property Title As String
        Get
            Return CType(GetValue(TitleProperty), String)
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipBackgroundProperty As DependencyProperty = DependencyProperty.Register("ToolTipBackground", GetType(String), GetType(JaltaRioTextBox))
    Public Property ToolTipBackground As String
        Get
            Return CType(GetValue(ToolTipBackgroundProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipBackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipLocationProperty As DependencyProperty = DependencyProperty.Register("ToolTipLocation", GetType(String), GetType(JaltaRioTextBox))
    Public Property ToolTipLocation As String
        Get
            Return CType(GetValue(ToolTipLocationProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipLocationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipStyleProperty As DependencyProperty = DependencyProperty.Register("ToolTipStyle", GetType(String), GetType(JaltaRioTextBox))
    Public Property ToolTipStyle As String
        Get
            Return CType(GetValue(ToolTipStyleProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsRequiredProperty As DependencyProperty = DependencyProperty.Register("IsRequired", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Campo_Obrigatorio = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property IsRequired As Object
        Get
            Return GetValue(IsRequiredProperty)
        End Get
        Set(value As Object)
            SetValue(IsRequiredProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BusyProperty As DependencyProperty = DependencyProperty.Register("Busy", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Busy As Object
        Get
            Return GetValue(BusyProperty)
        End Get
        Set(value As Object)
            SetValue(BusyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DetalheProperty As DependencyProperty = DependencyProperty.Register("Detalhe", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Detalhe As Object
        Get
            Return GetValue(DetalheProperty)
        End Get
        Set(value As Object)
            SetValue(DetalheProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_JaltaRioTextBoxProperty As DependencyProperty = DependencyProperty.Register("Estilo_JaltaRioTextBox", GetType(String), GetType(JaltaRioTextBox))
    Public Property Estilo_JaltaRioTextBox As String
        Get
            Return CType(GetValue(Estilo_JaltaRioTextBoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Estilo_JaltaRioTextBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoDadosProperty As DependencyProperty = DependencyProperty.Register("TipoDados", GetType(String), GetType(JaltaRioTextBox))
    Public Property TipoDados As String
        Get
            Return CType(GetValue(TipoDadosProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoDadosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValidaDadoProperty As DependencyProperty = DependencyProperty.Register("ValidaDado", GetType(String), GetType(JaltaRioTextBox))
    Public Property ValidaDado As String
        Get
            Return CType(GetValue(ValidaDadoProperty), String)
        End Get
        Set(value As String)
            SetValue(ValidaDadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PropriedadeProperty As DependencyProperty = DependencyProperty.Register("Propriedade", GetType(String), GetType(JaltaRioTextBox))
    Public Property Propriedade As String
        Get
            Return CType(GetValue(PropriedadeProperty), String)
        End Get
        Set(value As String)
            SetValue(PropriedadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TagDoComboBoxProperty As DependencyProperty = DependencyProperty.Register("TagDoComboBox", GetType(String), GetType(JaltaRioTextBox))
    Public Property TagDoComboBox As String
        Get
            Return CType(GetValue(TagDoComboBoxProperty), String)
        End Get
        Set(value As String)
            SetValue(TagDoComboBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cadastro_SelecionadoProperty As DependencyProperty = DependencyProperty.Register("Cadastro_Selecionado", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Cadastro_Selecionado As Object
        Get
            Return GetValue(Cadastro_SelecionadoProperty)
        End Get
        Set(value As Object)
            SetValue(Cadastro_SelecionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_DigitadoProperty As DependencyProperty = DependencyProperty.Register("Valor_Digitado", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Valor_Digitado As Object
        Get
            Return GetValue(Valor_DigitadoProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_DigitadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_SelecionadoProperty As DependencyProperty = DependencyProperty.Register("Valor_Selecionado", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Valor_Selecionado As Object
        Get
            Return GetValue(Valor_SelecionadoProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_SelecionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorBordaProperty As DependencyProperty = DependencyProperty.Register("CorBorda", GetType(String), GetType(JaltaRioTextBox))
    Public Property CorBorda As String
        Get
            Return CType(GetValue(CorBordaProperty), String)
        End Get
        Set(value As String)
            SetValue(CorBordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_PreFixoProperty As DependencyProperty = DependencyProperty.Register("Label_PreFixo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Label_PreFixo As String
        Get
            Return CType(GetValue(Label_PreFixoProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_PreFixoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_WidthProperty As DependencyProperty = DependencyProperty.Register("Label_Width", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Label_Width As Double
        Get
            Return CType(GetValue(Label_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Label_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Label_Visibility", GetType(String), GetType(JaltaRioTextBox))
    Public Property Label_Visibility As String
        Get
            Return CType(GetValue(Label_VisibilityProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_InicialProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Inicial", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mensagem_Inicial As String
        Get
            Return CType(GetValue(Mensagem_InicialProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_InicialProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CondicoesConversaoProperty As DependencyProperty = DependencyProperty.Register("CondicoesConversao", GetType(String), GetType(JaltaRioTextBox))
    Public Property CondicoesConversao As String
        Get
            Return CType(GetValue(CondicoesConversaoProperty), String)
        End Get
        Set(value As String)
            SetValue(CondicoesConversaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Banco_DadosProperty As DependencyProperty = DependencyProperty.Register("Banco_Dados", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Banco_Dados As Object
        Get
            Return GetValue(Banco_DadosProperty)
        End Get
        Set(value As Object)
            SetValue(Banco_DadosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayMemberBindingProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberBinding", GetType(Object), GetType(JaltaRioTextBox))
    Public Property DisplayMemberBinding As Object
        Get
            Return GetValue(DisplayMemberBindingProperty)
        End Get
        Set(value As Object)
            SetValue(DisplayMemberBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_Erro_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_Obrigatorio", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mensagem_Erro_Obrigatorio As String
        Get
            Return CType(GetValue(Mensagem_Erro_ObrigatorioProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_Erro_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Limpar_Tecla_EscapeProperty As DependencyProperty = DependencyProperty.Register("Limpar_Tecla_Escape", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Limpar_Tecla_Escape As Boolean
        Get
            Return CType(GetValue(Limpar_Tecla_EscapeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Limpar_Tecla_EscapeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Propriedade_ShowProperty As DependencyProperty = DependencyProperty.Register("Propriedade_Show", GetType(String), GetType(JaltaRioTextBox))
    Public Property Propriedade_Show As String
        Get
            Return CType(GetValue(Propriedade_ShowProperty), String)
        End Get
        Set(value As String)
            SetValue(Propriedade_ShowProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilitar_BuscaProperty As DependencyProperty = DependencyProperty.Register("Habilitar_Busca", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Habilitar_Busca As Boolean
        Get
            Return CType(GetValue(Habilitar_BuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Habilitar_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Inibir_Altertar_T0Property As DependencyProperty = DependencyProperty.Register("Inibir_Altertar_T0", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Inibir_Altertar_T0 As Boolean
        Get
            Return CType(GetValue(Inibir_Altertar_T0Property), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Inibir_Altertar_T0Property, value)
        End Set
    End Property

    Public Shared ReadOnly Somente_Leitura_BuscaProperty As DependencyProperty = DependencyProperty.Register("Somente_Leitura_Busca", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Somente_Leitura_Busca As Boolean
        Get
            Return CType(GetValue(Somente_Leitura_BuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Somente_Leitura_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Etiqueta", GetType(String), GetType(JaltaRioTextBox))
    Public Property Etiqueta As String
        Get
            Return CType(GetValue(EtiquetaProperty), String)
        End Get
        Set(value As String)
            SetValue(EtiquetaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Etiqueta_EsquerdaProperty As DependencyProperty = DependencyProperty.Register("Etiqueta_Esquerda", GetType(String), GetType(JaltaRioTextBox))
    Public Property Etiqueta_Esquerda As String
        Get
            Return CType(GetValue(Etiqueta_EsquerdaProperty), String)
        End Get
        Set(value As String)
            SetValue(Etiqueta_EsquerdaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly etiqueta_em_cimaProperty As DependencyProperty = DependencyProperty.Register("etiqueta_em_cima", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property etiqueta_em_cima As Boolean
        Get
            Return CType(GetValue(etiqueta_em_cimaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(etiqueta_em_cimaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Descricao_CampoProperty As DependencyProperty = DependencyProperty.Register("Descricao_Campo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Descricao_Campo As String
        Get
            Return CType(GetValue(Descricao_CampoProperty), String)
        End Get
        Set(value As String)
            SetValue(Descricao_CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_EsquerdaProperty As DependencyProperty = DependencyProperty.Register("Label_Esquerda", GetType(String), GetType(JaltaRioTextBox))
    Public Property Label_Esquerda As String
        Get
            Return CType(GetValue(Label_EsquerdaProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_EsquerdaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Style_DetalheProperty As DependencyProperty = DependencyProperty.Register("Style_Detalhe", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Style_Detalhe As Object
        Get
            Return GetValue(Style_DetalheProperty)
        End Get
        Set(value As Object)
            SetValue(Style_DetalheProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BusinessObjectHostDataTypeProperty As DependencyProperty = DependencyProperty.Register("BusinessObjectHostDataType", GetType(Object), GetType(JaltaRioTextBox))
    Public Property BusinessObjectHostDataType As Object
        Get
            Return GetValue(BusinessObjectHostDataTypeProperty)
        End Get
        Set(value As Object)
            SetValue(BusinessObjectHostDataTypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly KeepLabelVisibleProperty As DependencyProperty = DependencyProperty.Register("KeepLabelVisible", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property KeepLabelVisible As Boolean
        Get
            Return CType(GetValue(KeepLabelVisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(KeepLabelVisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PadraoProperty As DependencyProperty = DependencyProperty.Register("Padrao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Padrao As String
        Get
            Return CType(GetValue(PadraoProperty), String)
        End Get
        Set(value As String)
            SetValue(PadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoPadraoProperty As DependencyProperty = DependencyProperty.Register("TamanhoPadrao", GetType(String), GetType(JaltaRioTextBox))
    Public Property TamanhoPadrao As String
        Get
            Return CType(GetValue(TamanhoPadraoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoPadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_FracoProperty As DependencyProperty = DependencyProperty.Register("Texto_Fraco", GetType(String), GetType(JaltaRioTextBox))
    Public Property Texto_Fraco As String
        Get
            Return CType(GetValue(Texto_FracoProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_FracoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ApelidoProperty As DependencyProperty = DependencyProperty.Register("Apelido", GetType(String), GetType(JaltaRioTextBox))
    Public Property Apelido As String
        Get
            Return CType(GetValue(ApelidoProperty), String)
        End Get
        Set(value As String)
            SetValue(ApelidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_Botao_LupaProperty As DependencyProperty = DependencyProperty.Register("Mostra_Botao_Lupa", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Mostra_Botao_Lupa As Object
        Get
            Return GetValue(Mostra_Botao_LupaProperty)
        End Get
        Set(value As Object)
            SetValue(Mostra_Botao_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_TituloProperty As DependencyProperty = DependencyProperty.Register("Texto_Titulo", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Texto_Titulo As String
        Get
            Return CType(GetValue(Texto_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lookup_Nome_TabelaProperty As DependencyProperty = DependencyProperty.Register("Lookup_Nome_Tabela", GetType(String), GetType(JaltaRioTextBox))
    Public Property Lookup_Nome_Tabela As String
        Get
            Return CType(GetValue(Lookup_Nome_TabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Lookup_Nome_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lookup_Campo_Busca_PrincipalProperty As DependencyProperty = DependencyProperty.Register("Lookup_Campo_Busca_Principal", GetType(String), GetType(JaltaRioTextBox))
    Public Property Lookup_Campo_Busca_Principal As String
        Get
            Return CType(GetValue(Lookup_Campo_Busca_PrincipalProperty), String)
        End Get
        Set(value As String)
            SetValue(Lookup_Campo_Busca_PrincipalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lookup_Nome_Campo_GridProperty As DependencyProperty = DependencyProperty.Register("Lookup_Nome_Campo_Grid", GetType(String), GetType(JaltaRioTextBox))
    Public Property Lookup_Nome_Campo_Grid As String
        Get
            Return CType(GetValue(Lookup_Nome_Campo_GridProperty), String)
        End Get
        Set(value As String)
            SetValue(Lookup_Nome_Campo_GridProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_Teclado_CelularProperty As DependencyProperty = DependencyProperty.Register("Tipo_Teclado_Celular", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Teclado_Celular As String
        Get
            Return CType(GetValue(Tipo_Teclado_CelularProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_Teclado_CelularProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_FocoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Foco", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Foco As String
        Get
            Return CType(GetValue(Tipo_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lookup_Campo_IdProperty As DependencyProperty = DependencyProperty.Register("Lookup_Campo_Id", GetType(String), GetType(JaltaRioTextBox))
    Public Property Lookup_Campo_Id As String
        Get
            Return CType(GetValue(Lookup_Campo_IdProperty), String)
        End Get
        Set(value As String)
            SetValue(Lookup_Campo_IdProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Proxima_Tecla_EnterProperty As DependencyProperty = DependencyProperty.Register("Proxima_Tecla_Enter", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Proxima_Tecla_Enter As Object
        Get
            Return GetValue(Proxima_Tecla_EnterProperty)
        End Get
        Set(value As Object)
            SetValue(Proxima_Tecla_EnterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Commit_AutomaticoProperty As DependencyProperty = DependencyProperty.Register("Commit_Automatico", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Commit_Automatico As Object
        Get
            Return GetValue(Commit_AutomaticoProperty)
        End Get
        Set(value As Object)
            SetValue(Commit_AutomaticoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lookup_Select_Ao_EntrarProperty As DependencyProperty = DependencyProperty.Register("Lookup_Select_Ao_Entrar", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Lookup_Select_Ao_Entrar As Object
        Get
            Return GetValue(Lookup_Select_Ao_EntrarProperty)
        End Get
        Set(value As Object)
            SetValue(Lookup_Select_Ao_EntrarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_TituloProperty As DependencyProperty = DependencyProperty.Register("Fonte_Titulo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Fonte_Titulo As String
        Get
            Return CType(GetValue(Fonte_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Fonte_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_TituloProperty As DependencyProperty = DependencyProperty.Register("Cor_Titulo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Cor_Titulo As String
        Get
            Return CType(GetValue(Cor_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Cor_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lookup_Campo_NomeProperty As DependencyProperty = DependencyProperty.Register("Lookup_Campo_Nome", GetType(String), GetType(JaltaRioTextBox))
    Public Property Lookup_Campo_Nome As String
        Get
            Return CType(GetValue(Lookup_Campo_NomeProperty), String)
        End Get
        Set(value As String)
            SetValue(Lookup_Campo_NomeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lookup_Exibir_Busca_PrincipalProperty As DependencyProperty = DependencyProperty.Register("Lookup_Exibir_Busca_Principal", GetType(String), GetType(JaltaRioTextBox))
    Public Property Lookup_Exibir_Busca_Principal As String
        Get
            Return CType(GetValue(Lookup_Exibir_Busca_PrincipalProperty), String)
        End Get
        Set(value As String)
            SetValue(Lookup_Exibir_Busca_PrincipalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lookup_Campo_Busca_Avancada_1Property As DependencyProperty = DependencyProperty.Register("Lookup_Campo_Busca_Avancada_1", GetType(String), GetType(JaltaRioTextBox))
    Public Property Lookup_Campo_Busca_Avancada_1 As String
        Get
            Return CType(GetValue(Lookup_Campo_Busca_Avancada_1Property), String)
        End Get
        Set(value As String)
            SetValue(Lookup_Campo_Busca_Avancada_1Property, value)
        End Set
    End Property

    Public Shared ReadOnly NomeTabelaProperty As DependencyProperty = DependencyProperty.Register("NomeTabela", GetType(String), GetType(JaltaRioTextBox))
    Public Property NomeTabela As String
        Get
            Return CType(GetValue(NomeTabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(NomeTabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NomeCampoProperty As DependencyProperty = DependencyProperty.Register("NomeCampo", GetType(String), GetType(JaltaRioTextBox))
    Public Property NomeCampo As String
        Get
            Return CType(GetValue(NomeCampoProperty), String)
        End Get
        Set(value As String)
            SetValue(NomeCampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_AsteriscoProperty As DependencyProperty = DependencyProperty.Register("Mostra_Asterisco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostra_Asterisco As Boolean
        Get
            Return CType(GetValue(Mostra_AsteriscoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostra_AsteriscoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StatusProperty As DependencyProperty = DependencyProperty.Register("Status", GetType(String), GetType(JaltaRioTextBox))
    Public Property Status As String
        Get
            Return CType(GetValue(StatusProperty), String)
        End Get
        Set(value As String)
            SetValue(StatusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Ao_ClicarProperty As DependencyProperty = DependencyProperty.Register("Foco_Ao_Clicar", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Foco_Ao_Clicar As Boolean
        Get
            Return CType(GetValue(Foco_Ao_ClicarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Foco_Ao_ClicarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FormatoProperty As DependencyProperty = DependencyProperty.Register("Formato", GetType(String), GetType(JaltaRioTextBox))
    Public Property Formato As String
        Get
            Return CType(GetValue(FormatoProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataNaoInformadaProperty As DependencyProperty = DependencyProperty.Register("DataNaoInformada", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property DataNaoInformada As Boolean
        Get
            Return CType(GetValue(DataNaoInformadaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(DataNaoInformadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdTextBoxProperty As DependencyProperty = DependencyProperty.Register("IdTextBox", GetType(String), GetType(JaltaRioTextBox))
    Public Property IdTextBox As String
        Get
            Return CType(GetValue(IdTextBoxProperty), String)
        End Get
        Set(value As String)
            SetValue(IdTextBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HerdaAlinhamentoProperty As DependencyProperty = DependencyProperty.Register("HerdaAlinhamento", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property HerdaAlinhamento As Boolean
        Get
            Return CType(GetValue(HerdaAlinhamentoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HerdaAlinhamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GuiaProperty As DependencyProperty = DependencyProperty.Register("Guia", GetType(String), GetType(JaltaRioTextBox))
    Public Property Guia As String
        Get
            Return CType(GetValue(GuiaProperty), String)
        End Get
        Set(value As String)
            SetValue(GuiaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InstrucaoProperty As DependencyProperty = DependencyProperty.Register("Instrucao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Instrucao As String
        Get
            Return CType(GetValue(InstrucaoProperty), String)
        End Get
        Set(value As String)
            SetValue(InstrucaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_SoNumerosProperty As DependencyProperty = DependencyProperty.Register("Text_SoNumeros", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Text_SoNumeros As Boolean
        Get
            Return CType(GetValue(Text_SoNumerosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Text_SoNumerosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_TipoBuscaProperty As DependencyProperty = DependencyProperty.Register("Text_TipoBusca", GetType(String), GetType(JaltaRioTextBox))
    Public Property Text_TipoBusca As String
        Get
            Return CType(GetValue(Text_TipoBuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_TipoBuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_FaixaProperty As DependencyProperty = DependencyProperty.Register("Text_Faixa", GetType(String), GetType(JaltaRioTextBox))
    Public Property Text_Faixa As String
        Get
            Return CType(GetValue(Text_FaixaProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_FaixaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CampoVinculoProperty As DependencyProperty = DependencyProperty.Register("CampoVinculo", GetType(String), GetType(JaltaRioTextBox))
    Public Property CampoVinculo As String
        Get
            Return CType(GetValue(CampoVinculoProperty), String)
        End Get
        Set(value As String)
            SetValue(CampoVinculoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_InfoAdicionalBuscaProperty As DependencyProperty = DependencyProperty.Register("Text_InfoAdicionalBusca", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Text_InfoAdicionalBusca As Object
        Get
            Return GetValue(Text_InfoAdicionalBuscaProperty)
        End Get
        Set(value As Object)
            SetValue(Text_InfoAdicionalBuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_TipoCampoBaseProperty As DependencyProperty = DependencyProperty.Register("Validacao_TipoCampoBase", GetType(String), GetType(JaltaRioTextBox))
    Public Property Validacao_TipoCampoBase As String
        Get
            Return CType(GetValue(Validacao_TipoCampoBaseProperty), String)
        End Get
        Set(value As String)
            SetValue(Validacao_TipoCampoBaseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_UppercaseProperty As DependencyProperty = DependencyProperty.Register("Validacao_Uppercase", GetType(String), GetType(JaltaRioTextBox))
    Public Property Validacao_Uppercase As String
        Get
            Return CType(GetValue(Validacao_UppercaseProperty), String)
        End Get
        Set(value As String)
            SetValue(Validacao_UppercaseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_UppercasePermitidosProperty As DependencyProperty = DependencyProperty.Register("Validacao_UppercasePermitidos", GetType(String), GetType(JaltaRioTextBox))
    Public Property Validacao_UppercasePermitidos As String
        Get
            Return CType(GetValue(Validacao_UppercasePermitidosProperty), String)
        End Get
        Set(value As String)
            SetValue(Validacao_UppercasePermitidosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Validacao_Tamanho", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Validacao_Tamanho As Double
        Get
            Return CType(GetValue(Validacao_TamanhoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Validacao_TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_EstadoProperty As DependencyProperty = DependencyProperty.Register("Validacao_Estado", GetType(String), GetType(JaltaRioTextBox))
    Public Property Validacao_Estado As String
        Get
            Return CType(GetValue(Validacao_EstadoProperty), String)
        End Get
        Set(value As String)
            SetValue(Validacao_EstadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_MsgObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Validacao_MsgObrigatorio", GetType(String), GetType(JaltaRioTextBox))
    Public Property Validacao_MsgObrigatorio As String
        Get
            Return CType(GetValue(Validacao_MsgObrigatorioProperty), String)
        End Get
        Set(value As String)
            SetValue(Validacao_MsgObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NomeVariavelBancoProperty As DependencyProperty = DependencyProperty.Register("NomeVariavelBanco", GetType(String), GetType(JaltaRioTextBox))
    Public Property NomeVariavelBanco As String
        Get
            Return CType(GetValue(NomeVariavelBancoProperty), String)
        End Get
        Set(value As String)
            SetValue(NomeVariavelBancoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Variavel_RetornoProperty As DependencyProperty = DependencyProperty.Register("Variavel_Retorno", GetType(String), GetType(JaltaRioTextBox))
    Public Property Variavel_Retorno As String
        Get
            Return CType(GetValue(Variavel_RetornoProperty), String)
        End Get
        Set(value As String)
            SetValue(Variavel_RetornoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EhCheckBoxSemTextoProperty As DependencyProperty = DependencyProperty.Register("EhCheckBoxSemTexto", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property EhCheckBoxSemTexto As Boolean
        Get
            Return CType(GetValue(EhCheckBoxSemTextoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EhCheckBoxSemTextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TemBotaoLupaProperty As DependencyProperty = DependencyProperty.Register("TemBotaoLupa", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property TemBotaoLupa As Boolean
        Get
            Return CType(GetValue(TemBotaoLupaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TemBotaoLupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_Tela_InfoProperty As DependencyProperty = DependencyProperty.Register("Numero_Tela_Info", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Numero_Tela_Info As Integer
        Get
            Return CType(GetValue(Numero_Tela_InfoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_Tela_InfoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EhSomenteLeituraProperty As DependencyProperty = DependencyProperty.Register("EhSomenteLeitura", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).IsReadOnly = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property EhSomenteLeitura As Object
        Get
            Return GetValue(EhSomenteLeituraProperty)
        End Get
        Set(value As Object)
            SetValue(EhSomenteLeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Int32_MinValueProperty As DependencyProperty = DependencyProperty.Register("Int32_MinValue", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Int32_MinValue As Integer
        Get
            Return CType(GetValue(Int32_MinValueProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Int32_MinValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Int32_MaxValueProperty As DependencyProperty = DependencyProperty.Register("Int32_MaxValue", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Int32_MaxValue As Integer
        Get
            Return CType(GetValue(Int32_MaxValueProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Int32_MaxValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DetalhesProperty As DependencyProperty = DependencyProperty.Register("Detalhes", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, AddressOf Detalhes_Sub_Tabela_Mudou))
    Public Property Detalhes As Object
        Get
            Return GetValue(DetalhesProperty)
        End Get
        Set(value As Object)
            SetValue(DetalhesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Aceita_NegativoProperty As DependencyProperty = DependencyProperty.Register("Aceita_Negativo", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Aceita_Negativo As Boolean
        Get
            Return CType(GetValue(Aceita_NegativoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Aceita_NegativoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Aceita_EspacosProperty As DependencyProperty = DependencyProperty.Register("Aceita_Espacos", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Aceita_Espacos As Boolean
        Get
            Return CType(GetValue(Aceita_EspacosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Aceita_EspacosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Pode_Abrir_Busca_Ao_Clicar_BotaoProperty As DependencyProperty = DependencyProperty.Register("Pode_Abrir_Busca_Ao_Clicar_Botao", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Pode_Abrir_Busca_Ao_Clicar_Botao As Boolean
        Get
            Return CType(GetValue(Pode_Abrir_Busca_Ao_Clicar_BotaoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Pode_Abrir_Busca_Ao_Clicar_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_GerenciamentoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Gerenciamento", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Gerenciamento As String
        Get
            Return CType(GetValue(Tipo_GerenciamentoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_GerenciamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Direction_AvisoProperty As DependencyProperty = DependencyProperty.Register("Direction_Aviso", GetType(String), GetType(JaltaRioTextBox))
    Public Property Direction_Aviso As String
        Get
            Return CType(GetValue(Direction_AvisoProperty), String)
        End Get
        Set(value As String)
            SetValue(Direction_AvisoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Canto_RetoProperty As DependencyProperty = DependencyProperty.Register("Canto_Reto", GetType(String), GetType(JaltaRioTextBox))
    Public Property Canto_Reto As String
        Get
            Return CType(GetValue(Canto_RetoProperty), String)
        End Get
        Set(value As String)
            SetValue(Canto_RetoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Binding_PropriedadeProperty As DependencyProperty = DependencyProperty.Register("Binding_Propriedade", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Binding_Propriedade As Object
        Get
            Return GetValue(Binding_PropriedadeProperty)
        End Get
        Set(value As Object)
            SetValue(Binding_PropriedadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Binding_SalvarProperty As DependencyProperty = DependencyProperty.Register("Binding_Salvar", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Binding_Salvar As Object
        Get
            Return GetValue(Binding_SalvarProperty)
        End Get
        Set(value As Object)
            SetValue(Binding_SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BuscaTipoProperty As DependencyProperty = DependencyProperty.Register("BuscaTipo", GetType(String), GetType(JaltaRioTextBox))
    Public Property BuscaTipo As String
        Get
            Return CType(GetValue(BuscaTipoProperty), String)
        End Get
        Set(value As String)
            SetValue(BuscaTipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_Busca_RespostaProperty As DependencyProperty = DependencyProperty.Register("Text_Busca_Resposta", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Text_Busca_Resposta As Object
        Get
            Return GetValue(Text_Busca_RespostaProperty)
        End Get
        Set(value As Object)
            SetValue(Text_Busca_RespostaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_TituloProperty As DependencyProperty = DependencyProperty.Register("Mostra_Titulo", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostra_Titulo As Boolean
        Get
            Return CType(GetValue(Mostra_TituloProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostra_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Data_ContextProperty As DependencyProperty = DependencyProperty.Register("Data_Context", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Data_Context As Object
        Get
            Return GetValue(Data_ContextProperty)
        End Get
        Set(value As Object)
            SetValue(Data_ContextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_Busca_NumericoProperty As DependencyProperty = DependencyProperty.Register("Text_Busca_Numerico", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Text_Busca_Numerico As Boolean
        Get
            Return CType(GetValue(Text_Busca_NumericoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Text_Busca_NumericoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DestacarAoTer_FocoProperty As DependencyProperty = DependencyProperty.Register("DestacarAoTer_Foco", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property DestacarAoTer_Foco As Boolean
        Get
            Return CType(GetValue(DestacarAoTer_FocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(DestacarAoTer_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxLenghtProperty As DependencyProperty = DependencyProperty.Register("MaxLenght", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property MaxLenght As Integer
        Get
            Return CType(GetValue(MaxLenghtProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MaxLenghtProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_ToolTip_3Property As DependencyProperty = DependencyProperty.Register("IdealSoft_ToolTip_3", GetType(String), GetType(JaltaRioTextBox))
    Public Property IdealSoft_ToolTip_3 As String
        Get
            Return CType(GetValue(IdealSoft_ToolTip_3Property), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_ToolTip_3Property, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_ConteudoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Conteudo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Conteudo As String
        Get
            Return CType(GetValue(Tipo_ConteudoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_ConteudoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_ToolTip_2Property As DependencyProperty = DependencyProperty.Register("IdealSoft_ToolTip_2", GetType(String), GetType(JaltaRioTextBox))
    Public Property IdealSoft_ToolTip_2 As String
        Get
            Return CType(GetValue(IdealSoft_ToolTip_2Property), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_ToolTip_2Property, value)
        End Set
    End Property

    Public Shared ReadOnly Apenas_NumerosProperty As DependencyProperty = DependencyProperty.Register("Apenas_Numeros", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Apenas_Numeros As Boolean
        Get
            Return CType(GetValue(Apenas_NumerosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Apenas_NumerosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_BotoesProperty As DependencyProperty = DependencyProperty.Register("Exibir_Botoes", GetType(String), GetType(JaltaRioTextBox))
    Public Property Exibir_Botoes As String
        Get
            Return CType(GetValue(Exibir_BotoesProperty), String)
        End Get
        Set(value As String)
            SetValue(Exibir_BotoesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SoftReturnProperty As DependencyProperty = DependencyProperty.Register("SoftReturn", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property SoftReturn As Boolean
        Get
            Return CType(GetValue(SoftReturnProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SoftReturnProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ForceReturnProperty As DependencyProperty = DependencyProperty.Register("ForceReturn", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property ForceReturn As Boolean
        Get
            Return CType(GetValue(ForceReturnProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ForceReturnProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padding_InvisivelProperty As DependencyProperty = DependencyProperty.Register("Padding_Invisivel", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Padding_Invisivel As Integer
        Get
            Return CType(GetValue(Padding_InvisivelProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Padding_InvisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Margin_InvisivelProperty As DependencyProperty = DependencyProperty.Register("Margin_Invisivel", GetType(String), GetType(JaltaRioTextBox))
    Public Property Margin_Invisivel As String
        Get
            Return CType(GetValue(Margin_InvisivelProperty), String)
        End Get
        Set(value As String)
            SetValue(Margin_InvisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TempoDeEsperaProperty As DependencyProperty = DependencyProperty.Register("TempoDeEspera", GetType(String), GetType(JaltaRioTextBox))
    Public Property TempoDeEspera As String
        Get
            Return CType(GetValue(TempoDeEsperaProperty), String)
        End Get
        Set(value As String)
            SetValue(TempoDeEsperaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AceitaEnterProperty As DependencyProperty = DependencyProperty.Register("AceitaEnter", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property AceitaEnter As Boolean
        Get
            Return CType(GetValue(AceitaEnterProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AceitaEnterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ModoApresentacaoProperty As DependencyProperty = DependencyProperty.Register("ModoApresentacao", GetType(String), GetType(JaltaRioTextBox))
    Public Property ModoApresentacao As String
        Get
            Return CType(GetValue(ModoApresentacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(ModoApresentacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PermiteSelecionarCopiarTextoEmModoBloqueadoProperty As DependencyProperty = DependencyProperty.Register("PermiteSelecionarCopiarTextoEmModoBloqueado", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property PermiteSelecionarCopiarTextoEmModoBloqueado As Boolean
        Get
            Return CType(GetValue(PermiteSelecionarCopiarTextoEmModoBloqueadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PermiteSelecionarCopiarTextoEmModoBloqueadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AcessoTotalProperty As DependencyProperty = DependencyProperty.Register("AcessoTotal", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property AcessoTotal As Boolean
        Get
            Return CType(GetValue(AcessoTotalProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AcessoTotalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostrarInstrucaoCaixaAltaProperty As DependencyProperty = DependencyProperty.Register("MostrarInstrucaoCaixaAlta", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property MostrarInstrucaoCaixaAlta As Boolean
        Get
            Return CType(GetValue(MostrarInstrucaoCaixaAltaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostrarInstrucaoCaixaAltaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ContornoProperty As DependencyProperty = DependencyProperty.Register("Contorno", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Contorno As Boolean
        Get
            Return CType(GetValue(ContornoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ContornoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_Sem_TrimProperty As DependencyProperty = DependencyProperty.Register("Text_Sem_Trim", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Text_Sem_Trim As Boolean
        Get
            Return CType(GetValue(Text_Sem_TrimProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Text_Sem_TrimProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Read_OnlyProperty As DependencyProperty = DependencyProperty.Register("Read_Only", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Read_Only As Boolean
        Get
            Return CType(GetValue(Read_OnlyProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Read_OnlyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_AuxiliarProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Auxiliar", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mensagem_Auxiliar As String
        Get
            Return CType(GetValue(Mensagem_AuxiliarProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_AuxiliarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Renderizar_TagProperty As DependencyProperty = DependencyProperty.Register("Renderizar_Tag", GetType(String), GetType(JaltaRioTextBox))
    Public Property Renderizar_Tag As String
        Get
            Return CType(GetValue(Renderizar_TagProperty), String)
        End Get
        Set(value As String)
            SetValue(Renderizar_TagProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Format_MateriaProperty As DependencyProperty = DependencyProperty.Register("Format_Materia", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Format_Materia As Integer
        Get
            Return CType(GetValue(Format_MateriaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Format_MateriaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_ErroProperty As DependencyProperty = DependencyProperty.Register("Validacao_Erro", GetType(String), GetType(JaltaRioTextBox))
    Public Property Validacao_Erro As String
        Get
            Return CType(GetValue(Validacao_ErroProperty), String)
        End Get
        Set(value As String)
            SetValue(Validacao_ErroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Controle_LeituraProperty As DependencyProperty = DependencyProperty.Register("Controle_Leitura", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Controle_Leitura As Boolean
        Get
            Return CType(GetValue(Controle_LeituraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Controle_LeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataObjectProperty As DependencyProperty = DependencyProperty.Register("DataObject", GetType(Object), GetType(JaltaRioTextBox))
    Public Property DataObject As Object
        Get
            Return GetValue(DataObjectProperty)
        End Get
        Set(value As Object)
            SetValue(DataObjectProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValueColumnProperty As DependencyProperty = DependencyProperty.Register("ValueColumn", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, AddressOf ValueColumn_Mudou))
    Public Property ValueColumn As String
        Get
            Return CType(GetValue(ValueColumnProperty), String)
        End Get
        Set(value As String)
            SetValue(ValueColumnProperty, value)
        End Set
    End Property

    ''' <summary>The field's value (a date picker's date, else its text, given back when it loses the focus) is the member of DataObject that ValueColumn names, unless the field binds it itself.</summary>
    Private Shared Sub ValueColumn_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Valor = If(TypeOf d Is JaltaRioDatePicker, JaltaRioDatePicker.Data_SelecionadaProperty, TextProperty)
        If String.IsNullOrEmpty(CStr(e.NewValue)) OrElse BindingOperations.IsDataBound(d, Valor) Then Return
        BindingOperations.SetBinding(d, Valor, New Binding("DataObject." & CStr(e.NewValue)) With {.RelativeSource = RelativeSource.Self, .Mode = BindingMode.TwoWay,
                                     .UpdateSourceTrigger = If(Valor Is TextProperty, UpdateSourceTrigger.LostFocus, UpdateSourceTrigger.PropertyChanged)})
    End Sub

    Public Shared ReadOnly ColumnNameProperty As DependencyProperty = DependencyProperty.Register("ColumnName", GetType(String), GetType(JaltaRioTextBox))
    Public Property ColumnName As String
        Get
            Return CType(GetValue(ColumnNameProperty), String)
        End Get
        Set(value As String)
            SetValue(ColumnNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelTextProperty As DependencyProperty = DependencyProperty.Register("LabelText", GetType(String), GetType(JaltaRioTextBox))
    Public Property LabelText As String
        Get
            Return CType(GetValue(LabelTextProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelOrientationProperty As DependencyProperty = DependencyProperty.Register("LabelOrientation", GetType(String), GetType(JaltaRioTextBox))
    Public Property LabelOrientation As String
        Get
            Return CType(GetValue(LabelOrientationProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelOrientationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Classe_DadosProperty As DependencyProperty = DependencyProperty.Register("Classe_Dados", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Classe_Dados As Object
        Get
            Return GetValue(Classe_DadosProperty)
        End Get
        Set(value As Object)
            SetValue(Classe_DadosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_BuscaProperty As DependencyProperty = DependencyProperty.Register("Botao_Busca", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Botao_Busca As Boolean
        Get
            Return CType(GetValue(Botao_BuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Botao_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_ChaveProperty As DependencyProperty = DependencyProperty.Register("Valor_Chave", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Valor_Chave As Object
        Get
            Return GetValue(Valor_ChaveProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_DetalheProperty As DependencyProperty = DependencyProperty.Register("Valor_Detalhe", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Valor_Detalhe As Object
        Get
            Return GetValue(Valor_DetalheProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_DetalheProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Location_PlaceholderProperty As DependencyProperty = DependencyProperty.Register("Location_Placeholder", GetType(String), GetType(JaltaRioTextBox))
    Public Property Location_Placeholder As String
        Get
            Return CType(GetValue(Location_PlaceholderProperty), String)
        End Get
        Set(value As String)
            SetValue(Location_PlaceholderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_Fundo_PlaceholderProperty As DependencyProperty = DependencyProperty.Register("Valor_Fundo_Placeholder", GetType(String), GetType(JaltaRioTextBox))
    Public Property Valor_Fundo_Placeholder As String
        Get
            Return CType(GetValue(Valor_Fundo_PlaceholderProperty), String)
        End Get
        Set(value As String)
            SetValue(Valor_Fundo_PlaceholderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_ChaveProperty As DependencyProperty = DependencyProperty.Register("Text_Chave", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Text_Chave As Object
        Get
            Return GetValue(Text_ChaveProperty)
        End Get
        Set(value As Object)
            SetValue(Text_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ajuste_TextoProperty As DependencyProperty = DependencyProperty.Register("Ajuste_Texto", GetType(String), GetType(JaltaRioTextBox))
    Public Property Ajuste_Texto As String
        Get
            Return CType(GetValue(Ajuste_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Ajuste_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ControladorProperty As DependencyProperty = DependencyProperty.Register("Controlador", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Controlador As Object
        Get
            Return GetValue(ControladorProperty)
        End Get
        Set(value As Object)
            SetValue(ControladorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SequenciaProperty As DependencyProperty = DependencyProperty.Register("Sequencia", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Sequencia As Integer
        Get
            Return CType(GetValue(SequenciaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(SequenciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorFoiAlteradoProperty As DependencyProperty = DependencyProperty.Register("ValorFoiAlterado", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property ValorFoiAlterado As Boolean
        Get
            Return CType(GetValue(ValorFoiAlteradoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ValorFoiAlteradoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DicaCampoProperty As DependencyProperty = DependencyProperty.Register("DicaCampo", GetType(String), GetType(JaltaRioTextBox))
    Public Property DicaCampo As String
        Get
            Return CType(GetValue(DicaCampoProperty), String)
        End Get
        Set(value As String)
            SetValue(DicaCampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_AvisoProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Aviso", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mensagem_Aviso As String
        Get
            Return CType(GetValue(Mensagem_AvisoProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_AvisoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_TituloProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Titulo", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Mostrar_Titulo As Boolean
        Get
            Return CType(GetValue(Mostrar_TituloProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_TituloProperty As DependencyProperty = DependencyProperty.Register("Text_Titulo", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Text_Titulo As String
        Get
            Return CType(GetValue(Text_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoBaseProperty As DependencyProperty = DependencyProperty.Register("TamanhoBase", GetType(String), GetType(JaltaRioTextBox))
    Public Property TamanhoBase As String
        Get
            Return CType(GetValue(TamanhoBaseProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoBaseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhe_CodigoProperty As DependencyProperty = DependencyProperty.Register("Detalhe_Codigo", GetType(String), GetType(JaltaRioTextBox))
    Public Property Detalhe_Codigo As String
        Get
            Return CType(GetValue(Detalhe_CodigoProperty), String)
        End Get
        Set(value As String)
            SetValue(Detalhe_CodigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_TextoProperty As DependencyProperty = DependencyProperty.Register("Titulo_Texto", GetType(String), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Titulo_Texto As String
        Get
            Return CType(GetValue(Titulo_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Titulo_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_VisibilidadeProperty As DependencyProperty = DependencyProperty.Register("Titulo_Visibilidade", GetType(String), GetType(JaltaRioTextBox))
    Public Property Titulo_Visibilidade As String
        Get
            Return CType(GetValue(Titulo_VisibilidadeProperty), String)
        End Get
        Set(value As String)
            SetValue(Titulo_VisibilidadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TopDesignProperty As DependencyProperty = DependencyProperty.Register("TopDesign", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property TopDesign As Integer
        Get
            Return CType(GetValue(TopDesignProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TopDesignProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabOnEnterProperty As DependencyProperty = DependencyProperty.Register("TabOnEnter", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property TabOnEnter As Boolean
        Get
            Return CType(GetValue(TabOnEnterProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TabOnEnterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BarTopProperty As DependencyProperty = DependencyProperty.Register("BarTop", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property BarTop As Integer
        Get
            Return CType(GetValue(BarTopProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(BarTopProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TopMensagemErroProperty As DependencyProperty = DependencyProperty.Register("TopMensagemErro", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property TopMensagemErro As Integer
        Get
            Return CType(GetValue(TopMensagemErroProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TopMensagemErroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TopMensagemAvisoProperty As DependencyProperty = DependencyProperty.Register("TopMensagemAviso", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property TopMensagemAviso As Integer
        Get
            Return CType(GetValue(TopMensagemAvisoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TopMensagemAvisoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilita_PasteProperty As DependencyProperty = DependencyProperty.Register("Habilita_Paste", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Habilita_Paste As Boolean
        Get
            Return CType(GetValue(Habilita_PasteProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Habilita_PasteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilita_DeleteProperty As DependencyProperty = DependencyProperty.Register("Habilita_Delete", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Habilita_Delete As Boolean
        Get
            Return CType(GetValue(Habilita_DeleteProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Habilita_DeleteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_Minimo_CaracteresProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Minimo_Caracteres", GetType(Double), GetType(JaltaRioTextBox))
    Public Property Tamanho_Minimo_Caracteres As Double
        Get
            Return CType(GetValue(Tamanho_Minimo_CaracteresProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Tamanho_Minimo_CaracteresProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lupa_HabilitadaProperty As DependencyProperty = DependencyProperty.Register("Lupa_Habilitada", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Lupa_Habilitada As Boolean
        Get
            Return CType(GetValue(Lupa_HabilitadaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Lupa_HabilitadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibe_BuscaProperty As DependencyProperty = DependencyProperty.Register("Exibe_Busca", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Exibe_Busca As Boolean
        Get
            Return CType(GetValue(Exibe_BuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibe_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Seta_Cima_HabilitadaProperty As DependencyProperty = DependencyProperty.Register("Seta_Cima_Habilitada", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Seta_Cima_Habilitada As Boolean
        Get
            Return CType(GetValue(Seta_Cima_HabilitadaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Seta_Cima_HabilitadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_MaximaProperty As DependencyProperty = DependencyProperty.Register("Mascara_Maxima", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mascara_Maxima As String
        Get
            Return CType(GetValue(Mascara_MaximaProperty), String)
        End Get
        Set(value As String)
            SetValue(Mascara_MaximaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_MinimaProperty As DependencyProperty = DependencyProperty.Register("Mascara_Minima", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mascara_Minima As String
        Get
            Return CType(GetValue(Mascara_MinimaProperty), String)
        End Get
        Set(value As String)
            SetValue(Mascara_MinimaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PlaceHolder_TextProperty As DependencyProperty = DependencyProperty.Register("PlaceHolder_Text", GetType(String), GetType(JaltaRioTextBox))
    Public Property PlaceHolder_Text As String
        Get
            Return CType(GetValue(PlaceHolder_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(PlaceHolder_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Max_Descricao_LengthProperty As DependencyProperty = DependencyProperty.Register("Max_Descricao_Length", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Max_Descricao_Length As Integer
        Get
            Return CType(GetValue(Max_Descricao_LengthProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Max_Descricao_LengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mouse_Over_LongDescriptionProperty As DependencyProperty = DependencyProperty.Register("Mouse_Over_LongDescription", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Mouse_Over_LongDescription As Object
        Get
            Return GetValue(Mouse_Over_LongDescriptionProperty)
        End Get
        Set(value As Object)
            SetValue(Mouse_Over_LongDescriptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Localiza_ToolTipProperty As DependencyProperty = DependencyProperty.Register("Localiza_ToolTip", GetType(String), GetType(JaltaRioTextBox))
    Public Property Localiza_ToolTip As String
        Get
            Return CType(GetValue(Localiza_ToolTipProperty), String)
        End Get
        Set(value As String)
            SetValue(Localiza_ToolTipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validar_EntradaProperty As DependencyProperty = DependencyProperty.Register("Validar_Entrada", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Validar_Entrada As Object
        Get
            Return GetValue(Validar_EntradaProperty)
        End Get
        Set(value As Object)
            SetValue(Validar_EntradaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Is_Read_OnlyProperty As DependencyProperty = DependencyProperty.Register("Is_Read_Only", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, TextBox).IsReadOnly = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Is_Read_Only As Object
        Get
            Return GetValue(Is_Read_OnlyProperty)
        End Get
        Set(value As Object)
            SetValue(Is_Read_OnlyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Campo_BDProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo_BD", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Campo_BD As String
        Get
            Return CType(GetValue(Nome_Campo_BDProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Campo_BDProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lupa_VisibleProperty As DependencyProperty = DependencyProperty.Register("Lupa_Visible", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Mostrar_Lupa = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Lupa_Visible As Object
        Get
            Return GetValue(Lupa_VisibleProperty)
        End Get
        Set(value As Object)
            SetValue(Lupa_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_MaskProperty As DependencyProperty = DependencyProperty.Register("Text_Mask", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Text_Mask As Integer
        Get
            Return CType(GetValue(Text_MaskProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Text_MaskProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_MascaraProperty As DependencyProperty = DependencyProperty.Register("Tipo_Mascara", GetType(String), GetType(JaltaRioTextBox))
    Public Property Tipo_Mascara As String
        Get
            Return CType(GetValue(Tipo_MascaraProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_MascaraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconFontSizeProperty As DependencyProperty = DependencyProperty.Register("IconFontSize", GetType(Double), GetType(JaltaRioTextBox))
    Public Property IconFontSize As Double
        Get
            Return CType(GetValue(IconFontSizeProperty), Double)
        End Get
        Set(value As Double)
            SetValue(IconFontSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Hit_TextProperty As DependencyProperty = DependencyProperty.Register("Hit_Text", GetType(String), GetType(JaltaRioTextBox))
    Public Property Hit_Text As String
        Get
            Return CType(GetValue(Hit_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(Hit_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconeProperty As DependencyProperty = DependencyProperty.Register("Icone", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Icone As Object
        Get
            Return GetValue(IconeProperty)
        End Get
        Set(value As Object)
            SetValue(IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_FieldProperty As DependencyProperty = DependencyProperty.Register("Text_Field", GetType(Object), GetType(JaltaRioTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) If CType(d, TextBox).Text <> Convert.ToString(e.NewValue) Then CType(d, TextBox).Text = Convert.ToString(e.NewValue)))
    Public Property Text_Field As Object
        Get
            Return GetValue(Text_FieldProperty)
        End Get
        Set(value As Object)
            SetValue(Text_FieldProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabProperty As DependencyProperty = DependencyProperty.Register("Tab", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Tab As Object
        Get
            Return GetValue(TabProperty)
        End Get
        Set(value As Object)
            SetValue(TabProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Campo_LabelProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo_Label", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Campo_Label As String
        Get
            Return CType(GetValue(Nome_Campo_LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Campo_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Indicador_Campos_ObrigatoriosProperty As DependencyProperty = DependencyProperty.Register("Indicador_Campos_Obrigatorios", GetType(String), GetType(JaltaRioTextBox))
    Public Property Indicador_Campos_Obrigatorios As String
        Get
            Return CType(GetValue(Indicador_Campos_ObrigatoriosProperty), String)
        End Get
        Set(value As String)
            SetValue(Indicador_Campos_ObrigatoriosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTextWrappingProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTextWrapping", GetType(String), GetType(JaltaRioTextBox))
    Public Property JaltaRioTextWrapping As String
        Get
            Return CType(GetValue(JaltaRioTextWrappingProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTextWrappingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_FloatProperty As DependencyProperty = DependencyProperty.Register("Campo_Float", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Campo_Float As Integer
        Get
            Return CType(GetValue(Campo_FloatProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Campo_FloatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Sem_Auto_CompleteProperty As DependencyProperty = DependencyProperty.Register("Campo_Sem_Auto_Complete", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property Campo_Sem_Auto_Complete As Boolean
        Get
            Return CType(GetValue(Campo_Sem_Auto_CompleteProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_Sem_Auto_CompleteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AlignmentTextProperty As DependencyProperty = DependencyProperty.Register("AlignmentText", GetType(String), GetType(JaltaRioTextBox))
    Public Property AlignmentText As String
        Get
            Return CType(GetValue(AlignmentTextProperty), String)
        End Get
        Set(value As String)
            SetValue(AlignmentTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PaddingTextProperty As DependencyProperty = DependencyProperty.Register("PaddingText", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property PaddingText As Integer
        Get
            Return CType(GetValue(PaddingTextProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(PaddingTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padding_BselecaoProperty As DependencyProperty = DependencyProperty.Register("Padding_Bselecao", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Padding_Bselecao As Integer
        Get
            Return CType(GetValue(Padding_BselecaoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Padding_BselecaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Campo_BuscaProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo_Busca", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Campo_Busca As String
        Get
            Return CType(GetValue(Nome_Campo_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Campo_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Campo_ExibicaoProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo_Exibicao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Nome_Campo_Exibicao As String
        Get
            Return CType(GetValue(Nome_Campo_ExibicaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Campo_ExibicaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Preenchimento_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Preenchimento_Obrigatorio", GetType(Object), GetType(JaltaRioTextBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioTextBox).Campo_Obrigatorio = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Preenchimento_Obrigatorio As Object
        Get
            Return GetValue(Preenchimento_ObrigatorioProperty)
        End Get
        Set(value As Object)
            SetValue(Preenchimento_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PodeLimparProperty As DependencyProperty = DependencyProperty.Register("PodeLimpar", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property PodeLimpar As Boolean
        Get
            Return CType(GetValue(PodeLimparProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PodeLimparProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LimpaAutoCompleteNoLimparProperty As DependencyProperty = DependencyProperty.Register("LimpaAutoCompleteNoLimpar", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property LimpaAutoCompleteNoLimpar As Boolean
        Get
            Return CType(GetValue(LimpaAutoCompleteNoLimparProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(LimpaAutoCompleteNoLimparProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PodeForcarCarregamentoProperty As DependencyProperty = DependencyProperty.Register("PodeForcarCarregamento", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property PodeForcarCarregamento As Boolean
        Get
            Return CType(GetValue(PodeForcarCarregamentoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PodeForcarCarregamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Obrigatorio", GetType(String), GetType(JaltaRioTextBox))
    Public Property Mensagem_Obrigatorio As String
        Get
            Return CType(GetValue(Mensagem_ObrigatorioProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HabilitaBuscaNoLabelProperty As DependencyProperty = DependencyProperty.Register("HabilitaBuscaNoLabel", GetType(Boolean), GetType(JaltaRioTextBox))
    Public Property HabilitaBuscaNoLabel As Boolean
        Get
            Return CType(GetValue(HabilitaBuscaNoLabelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HabilitaBuscaNoLabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Min_InferiorProperty As DependencyProperty = DependencyProperty.Register("Min_Inferior", GetType(Integer), GetType(JaltaRioTextBox))
    Public Property Min_Inferior As Integer
        Get
            Return CType(GetValue(Min_InferiorProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Min_InferiorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Letra_de_InstrucaoProperty As DependencyProperty = DependencyProperty.Register("Letra_de_Instrucao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Letra_de_Instrucao As String
        Get
            Return CType(GetValue(Letra_de_InstrucaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Letra_de_InstrucaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_de_instrucaoProperty As DependencyProperty = DependencyProperty.Register("Texto_de_instrucao", GetType(String), GetType(JaltaRioTextBox))
    Public Property Texto_de_instrucao As String
        Get
            Return CType(GetValue(Texto_de_instrucaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_de_instrucaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_Help_PopupProperty As DependencyProperty = DependencyProperty.Register("Icone_Help_Popup", GetType(String), GetType(JaltaRioTextBox))
    Public Property Icone_Help_Popup As String
        Get
            Return CType(GetValue(Icone_Help_PopupProperty), String)
        End Get
        Set(value As String)
            SetValue(Icone_Help_PopupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_Image_MaterialProperty As DependencyProperty = DependencyProperty.Register("Button_Image_Material", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Button_Image_Material As Object
        Get
            Return GetValue(Button_Image_MaterialProperty)
        End Get
        Set(value As Object)
            SetValue(Button_Image_MaterialProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DefaultViewProperty As DependencyProperty = DependencyProperty.Register("DefaultView", GetType(Object), GetType(JaltaRioTextBox))
    Public Property DefaultView As Object
        Get
            Return GetValue(DefaultViewProperty)
        End Get
        Set(value As Object)
            SetValue(DefaultViewProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Vezes_PadraoProperty As DependencyProperty = DependencyProperty.Register("Vezes_Padrao", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Vezes_Padrao As Object
        Get
            Return GetValue(Vezes_PadraoProperty)
        End Get
        Set(value As Object)
            SetValue(Vezes_PadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Height_ModeProperty As DependencyProperty = DependencyProperty.Register("Height_Mode", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Height_Mode As Object
        Get
            Return GetValue(Height_ModeProperty)
        End Get
        Set(value As Object)
            SetValue(Height_ModeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EntidadeDataContextProperty As DependencyProperty = DependencyProperty.Register("EntidadeDataContext", GetType(Object), GetType(JaltaRioTextBox))
    Public Property EntidadeDataContext As Object
        Get
            Return GetValue(EntidadeDataContextProperty)
        End Get
        Set(value As Object)
            SetValue(EntidadeDataContextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CampoObrigatorioProperty As DependencyProperty = DependencyProperty.Register("CampoObrigatorio", GetType(Object), GetType(JaltaRioTextBox))
    Public Property CampoObrigatorio As Object
        Get
            Return GetValue(CampoObrigatorioProperty)
        End Get
        Set(value As Object)
            SetValue(CampoObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayNameProperty As DependencyProperty = DependencyProperty.Register("DisplayName", GetType(Object), GetType(JaltaRioTextBox))
    Public Property DisplayName As Object
        Get
            Return GetValue(DisplayNameProperty)
        End Get
        Set(value As Object)
            SetValue(DisplayNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RelacionadoProperty As DependencyProperty = DependencyProperty.Register("Relacionado", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Relacionado As Object
        Get
            Return GetValue(RelacionadoProperty)
        End Get
        Set(value As Object)
            SetValue(RelacionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Style_IS_TextBoxProperty As DependencyProperty = DependencyProperty.Register("Style_IS_TextBox", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Style_IS_TextBox As Object
        Get
            Return GetValue(Style_IS_TextBoxProperty)
        End Get
        Set(value As Object)
            SetValue(Style_IS_TextBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Con_AdicionalProperty As DependencyProperty = DependencyProperty.Register("Con_Adicional", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Con_Adicional As Object
        Get
            Return GetValue(Con_AdicionalProperty)
        End Get
        Set(value As Object)
            SetValue(Con_AdicionalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_Box_BindingProperty As DependencyProperty = DependencyProperty.Register("Text_Box_Binding", GetType(Object), GetType(JaltaRioTextBox))
    Public Property Text_Box_Binding As Object
        Get
            Return GetValue(Text_Box_BindingProperty)
        End Get
        Set(value As Object)
            SetValue(Text_Box_BindingProperty, value)
        End Set
    End Property
    #End Region

End Class

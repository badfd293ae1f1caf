''' <summary>
''' Lista de escolha das telas. Mostra no próprio campo a mensagem de erro ou de atenção e avisa a
''' escolha obrigatória em branco; Tipo_Enum lista um enumerador (Value é o membro escolhido); Valor é
''' o valor escolhido (SelectedValue); um Conjunto_Item_Combo no XAML entra com os itens dele.
''' </summary>
Public Class JaltaRioComboBox
    Inherits ComboBox
    Implements IJaltaRioControleBasico, IControle_Text_Align, ICampoMensagemErro

    Public Shared ReadOnly Mensagem_ErroProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata("", AddressOf Mensagem_Mudou))
    Public Shared ReadOnly Mensagem_AtencaoProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Atencao", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata("", AddressOf Mensagem_Mudou))
    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(""))
    Public Shared ReadOnly Campo_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Campo_Obrigatorio", GetType(Boolean), GetType(JaltaRioComboBox), New PropertyMetadata(False))
    Public Shared ReadOnly RequeridoProperty As DependencyProperty = DependencyProperty.Register("Requerido", GetType(Boolean), GetType(JaltaRioComboBox), New PropertyMetadata(False))
    Public Shared ReadOnly Tipo_EnumProperty As DependencyProperty = DependencyProperty.Register("Tipo_Enum", GetType(Type), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf Tipo_Enum_Mudou))
    Public Shared ReadOnly ValorProperty As DependencyProperty = DependencyProperty.Register("Valor", GetType(Object), GetType(JaltaRioComboBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Valor_Mudou))

    Public Property Mensagem_Erro As String Implements ICampoMensagemErro.Mensagem_Erro
        Get
            Return CStr(GetValue(Mensagem_ErroProperty))
        End Get
        Set(value As String)
            SetValue(Mensagem_ErroProperty, If(value, ""))
        End Set
    End Property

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

    Public Property Campo_Obrigatorio As Boolean
        Get
            Return CBool(GetValue(Campo_ObrigatorioProperty))
        End Get
        Set(value As Boolean)
            SetValue(Campo_ObrigatorioProperty, value)
        End Set
    End Property

    Public Property Requerido As Boolean
        Get
            Return CBool(GetValue(RequeridoProperty))
        End Get
        Set(value As Boolean)
            SetValue(RequeridoProperty, value)
        End Set
    End Property

    ''' <summary>Enumerador cujos membros a lista mostra (pelo nome de cada um).</summary>
    Public Property Tipo_Enum As Type
        Get
            Return CType(GetValue(Tipo_EnumProperty), Type)
        End Get
        Set(value As Type)
            SetValue(Tipo_EnumProperty, value)
        End Set
    End Property

    ''' <summary>Valor escolhido (o SelectedValue da lista).</summary>
    Public Property Valor As Object
        Get
            Return GetValue(ValorProperty)
        End Get
        Set(value As Object)
            SetValue(ValorProperty, value)
        End Set
    End Property

    ''' <summary>O valor escolhido: o membro do enumerador de Tipo_Enum, ou o SelectedValue.</summary>
    Public ReadOnly Property Value As Object
        Get
            Return SelectedValue
        End Get
    End Property

    Private Shared Sub Mensagem_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Lista As JaltaRioComboBox = CType(d, JaltaRioComboBox)
        Exibicao_Mensagens.Atualizar(Lista, Lista.Mensagem_Erro, Lista.Mensagem_Atencao)
    End Sub

    Private Shared Sub Tipo_Enum_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Lista As JaltaRioComboBox = CType(d, JaltaRioComboBox)
        Dim Tipo As Type = CType(e.NewValue, Type)
        If Tipo Is Nothing OrElse Not Tipo.IsEnum Then Return
        Lista.DisplayMemberPath = "Nome"
        Lista.SelectedValuePath = "Valor"
        Lista.ItemsSource = JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Object)(Tipo)
    End Sub

    ''' <summary>
    ''' The entries of an enumerator list given in IEnum_ItemsSource (Enum_Combo: Codigo, Nome) are the entries
    ''' offered, showing the name; the code is the SelectedValue.
    ''' </summary>
    Private Shared Sub IEnum_ItemsSource_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Lista As JaltaRioComboBox = CType(d, JaltaRioComboBox)
        If String.IsNullOrEmpty(Lista.DisplayMemberPath) Then Lista.DisplayMemberPath = "Nome"
        If String.IsNullOrEmpty(Lista.SelectedValuePath) Then Lista.SelectedValuePath = "Codigo"
        Lista.ItemsSource = TryCast(e.NewValue, System.Collections.IEnumerable)
    End Sub

    ''' <summary>The entries given in Lista are the entries offered.</summary>
    Private Shared Sub Lista_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, JaltaRioComboBox).ItemsSource = TryCast(e.NewValue, System.Collections.IEnumerable)
    End Sub

    ''' <summary>
    ''' The keys in Lista_Caption (separated by ";") offer their texts: the string the application's resources hold
    ''' under the key, else the key with its underscores as spaces.
    ''' </summary>
    Private Shared Sub Lista_Caption_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Chaves = If(CStr(e.NewValue), "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(C) C.Trim())
        CType(d, JaltaRioComboBox).ItemsSource = Chaves.Select(Function(C) If(TryCast(Application.Current?.TryFindResource(C), String), C.Replace("_", " "))).ToList()
    End Sub

    ''' <summary>With Troca_Index_Carregar the first entry is chosen when the list loads with none chosen.</summary>
    Private Shared Sub Troca_Index_Carregar_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Lista As JaltaRioComboBox = CType(d, JaltaRioComboBox)
        RemoveHandler Lista.Loaded, AddressOf Lista.Escolher_Primeiro
        If CBool(e.NewValue) Then AddHandler Lista.Loaded, AddressOf Lista.Escolher_Primeiro
    End Sub

    Private Sub Escolher_Primeiro(sender As Object, e As RoutedEventArgs)
        If SelectedIndex < 0 AndAlso Items.Count > 0 Then SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The entries written in Opcoes ("Chave=Texto&amp;Chave=Texto"): one item each, showing the text, its Tag (the
    ''' SelectedValue) the key; the entry of Opcao_Padrao chosen while none is.
    ''' </summary>
    Private Shared Sub Opcoes_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Lista As JaltaRioComboBox = CType(d, JaltaRioComboBox)
        If e.Property Is OpcoesProperty Then
            Lista.Items.Clear()
            For Each Opcao As String In If(Lista.Opcoes, "").Split({"&"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim Partes As String() = Opcao.Split({"="c}, 2)
                Lista.Items.Add(New ComboBoxItem With {.Tag = Partes(0), .Content = Partes(Partes.Length - 1)})
            Next
            If String.IsNullOrEmpty(Lista.SelectedValuePath) Then Lista.SelectedValuePath = "Tag"
        End If
        If Lista.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(Lista.Opcao_Padrao) Then
            Lista.SelectedItem = Lista.Items.OfType(Of ComboBoxItem)().FirstOrDefault(Function(I) Equals(I.Tag, Lista.Opcao_Padrao))
        End If
    End Sub

    Private Shared Sub Valor_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Lista As JaltaRioComboBox = CType(d, JaltaRioComboBox)
        If Not Equals(Lista.SelectedValue, e.NewValue) Then Lista.SelectedValue = e.NewValue
        If e.Property Is ValorProperty AndAlso Lista.Valor_Digitado AndAlso Not Equals(Lista.Valor_Do_Texto(), e.NewValue) Then Lista.Mostrar_Valor()
    End Sub

    ''' <summary>Numerico and Formato_Tipo make the list a box the value is typed in.</summary>
    Private Shared Sub Digitado_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Lista As JaltaRioComboBox = CType(d, JaltaRioComboBox)
        If Lista.Numerico OrElse Not String.IsNullOrEmpty(Lista.Formato_Tipo) Then Lista.SetCurrentValue(IsEditableProperty, True)
    End Sub

    ''' <summary>An editable list with nothing to pick: its Valor is what is typed.</summary>
    Private ReadOnly Property Valor_Digitado As Boolean
        Get
            Return IsEditable AndAlso Not HasItems
        End Get
    End Property

    Private _Mostrando_Valor As Boolean

    ''' <summary>
    ''' The value of the text typed (Nothing when blank): with Numerico a number (a whole one with Numerico_Apenas_Inteiro,
    ''' Nothing when it is none), else the text.
    ''' </summary>
    Private Function Valor_Do_Texto() As Object
        If String.IsNullOrWhiteSpace(Text) Then Return Nothing
        If Not Numerico Then Return Text
        Dim Inteiro As Integer, Numero As Decimal
        If Numerico_Apenas_Inteiro Then Return If(Integer.TryParse(Text, Inteiro), CObj(Inteiro), Nothing)
        Return If(Regras_Numericas.Tentar_Converter(Text, Numero), CObj(Numero), Nothing)
    End Function

    ''' <summary>Shows Valor in the text: a whole number with Numerico_Zero_a_Esquerda digits at least.</summary>
    Private Sub Mostrar_Valor()
        _Mostrando_Valor = True
        Try
            SetCurrentValue(TextProperty, If(Numerico AndAlso TypeOf Valor Is Integer, CInt(Valor).ToString(New String("0"c, Math.Max(1, Numerico_Zero_a_Esquerda))), Convert.ToString(Valor)))
        Finally
            _Mostrando_Valor = False
        End Try
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is TextProperty AndAlso Valor_Digitado AndAlso Not _Mostrando_Valor Then SetCurrentValue(ValorProperty, Valor_Do_Texto())
    End Sub

    ''' <summary>A Numerico box takes digits (and the decimal separator unless Numerico_Apenas_Inteiro); a Telefone one digits and a phone's marks.</summary>
    Protected Overrides Sub OnPreviewTextInput(e As TextCompositionEventArgs)
        If Numerico AndAlso Not Regras_Numericas.Digitacao_Valida(e.Text, If(Numerico_Apenas_Inteiro, 0, 28), False) Then e.Handled = True
        If Formato_Tipo = "Telefone" AndAlso e.Text.Any(Function(C) Not Char.IsDigit(C) AndAlso "()-+ ".IndexOf(C) < 0) Then e.Handled = True
        MyBase.OnPreviewTextInput(e)
    End Sub

    ''' <summary>The item given in SelectedItemBind is the one chosen.</summary>
    Private Shared Sub Item_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Lista As JaltaRioComboBox = CType(d, JaltaRioComboBox)
        If Not Equals(Lista.SelectedItem, e.NewValue) Then Lista.SelectedItem = e.NewValue
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        If Not Equals(Valor, SelectedValue) Then SetCurrentValue(ValorProperty, SelectedValue)
        If Not Equals(Selected_Value, SelectedValue) Then SetCurrentValue(Selected_ValueProperty, SelectedValue)
        If Not Equals(SelectedValue_Field, SelectedValue) Then SetCurrentValue(SelectedValue_FieldProperty, SelectedValue)
        If Not Equals(DataEscolhidoCodigo, SelectedValue) Then SetCurrentValue(DataEscolhidoCodigoProperty, SelectedValue)
        If Not Equals(SelectedItemBind, SelectedItem) Then SetCurrentValue(SelectedItemBindProperty, SelectedItem)
        If SelectedItem IsNot Nothing AndAlso Mensagem_Erro <> "" Then Mensagem_Erro = ""
    End Sub

    Protected Overrides Sub OnItemsChanged(e As Specialized.NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)
        If e.NewItems Is Nothing OrElse ItemsSource IsNot Nothing Then Return
        For Each Item As Object In e.NewItems
            Dim Conjunto As Conjunto_Item_Combo = TryCast(Item, Conjunto_Item_Combo)
            If Conjunto IsNot Nothing Then
                Dim Posicao As Integer = Items.IndexOf(Conjunto)
                Dispatcher.BeginInvoke(Sub() Expandir(Conjunto, Posicao))
            End If
        Next
    End Sub

    Private Sub Expandir(Conjunto As Conjunto_Item_Combo, Posicao As Integer)
        If Not Items.Contains(Conjunto) Then Return
        Dim Indice As Integer = SelectedIndex
        Items.Remove(Conjunto)
        For Each Item As Item_Combo In Conjunto.ToList()
            Conjunto.Remove(Item)
            Items.Insert(Posicao, Item)
            Posicao += 1
        Next
        If Indice >= 0 AndAlso Indice < Items.Count Then SelectedIndex = Indice
    End Sub

    Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
        MyBase.OnLostKeyboardFocus(e)
        If IsKeyboardFocusWithin OrElse IsDropDownOpen Then Return
        If Valor_Digitado AndAlso Numerico Then Mostrar_Valor()
        If (Campo_Obrigatorio OrElse Requerido) AndAlso SelectedItem Is Nothing AndAlso String.IsNullOrWhiteSpace(Text) AndAlso Mensagem_Erro = "" Then
            Mensagem_Erro = Regras_Validacao.Mensagem_Campo_Obrigatorio(Titulo)
        End If
    End Sub

    ''' <summary>Mostra a lista (Visivel) ou a põe no estado Oculto.</summary>
    Public Sub SetVisibilidade_Atual(Visivel As Boolean, Optional Oculto As Visibility = Visibility.Collapsed, Optional Concluido As Action = Nothing)
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Me, Visivel, Oculto, Concluido)
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly PopupHeightProperty As DependencyProperty = DependencyProperty.Register("PopupHeight", GetType(Double), GetType(JaltaRioComboBox))
    Public Property PopupHeight As Double
        Get
            Return CType(GetValue(PopupHeightProperty), Double)
        End Get
        Set(value As Double)
            SetValue(PopupHeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhe_Tabela_PaiProperty As DependencyProperty = DependencyProperty.Register("Detalhe_Tabela_Pai", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Detalhe_Tabela_Pai As Object
        Get
            Return GetValue(Detalhe_Tabela_PaiProperty)
        End Get
        Set(value As Object)
            SetValue(Detalhe_Tabela_PaiProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EnabledProperty As DependencyProperty = DependencyProperty.Register("Enabled", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Enabled As Object
        Get
            Return GetValue(EnabledProperty)
        End Get
        Set(value As Object)
            SetValue(EnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ListaProperty As DependencyProperty = DependencyProperty.Register("Lista", GetType(Object), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf Lista_Mudou))
    Public Property Lista As Object
        Get
            Return GetValue(ListaProperty)
        End Get
        Set(value As Object)
            SetValue(ListaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selected_IndexProperty As DependencyProperty = DependencyProperty.Register("Selected_Index", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property Selected_Index As Integer
        Get
            Return CType(GetValue(Selected_IndexProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Selected_IndexProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_Erro_MarginProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_Margin", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property Mensagem_Erro_Margin As Integer
        Get
            Return CType(GetValue(Mensagem_Erro_MarginProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Mensagem_Erro_MarginProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selected_ValueProperty As DependencyProperty = DependencyProperty.Register("Selected_Value", GetType(Object), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf Valor_Mudou))
    Public Property Selected_Value As Object
        Get
            Return GetValue(Selected_ValueProperty)
        End Get
        Set(value As Object)
            SetValue(Selected_ValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostraBotaoDeExcluirProperty As DependencyProperty = DependencyProperty.Register("MostraBotaoDeExcluir", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property MostraBotaoDeExcluir As Boolean
        Get
            Return CType(GetValue(MostraBotaoDeExcluirProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostraBotaoDeExcluirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValidacaoProperty As DependencyProperty = DependencyProperty.Register("Validacao", GetType(String), GetType(JaltaRioComboBox))
    Public Property Validacao As String
        Get
            Return CType(GetValue(ValidacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(ValidacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Links_LojaProperty As DependencyProperty = DependencyProperty.Register("Links_Loja", GetType(String), GetType(JaltaRioComboBox))
    Public Property Links_Loja As String
        Get
            Return CType(GetValue(Links_LojaProperty), String)
        End Get
        Set(value As String)
            SetValue(Links_LojaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_Objeto_SalvarProperty As DependencyProperty = DependencyProperty.Register("Tipo_Objeto_Salvar", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tipo_Objeto_Salvar As String
        Get
            Return CType(GetValue(Tipo_Objeto_SalvarProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_Objeto_SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Coluna_DisplayProperty As DependencyProperty = DependencyProperty.Register("Nome_Coluna_Display", GetType(String), GetType(JaltaRioComboBox))
    Public Property Nome_Coluna_Display As String
        Get
            Return CType(GetValue(Nome_Coluna_DisplayProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Coluna_DisplayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Coluna_SalvarProperty As DependencyProperty = DependencyProperty.Register("Nome_Coluna_Salvar", GetType(String), GetType(JaltaRioComboBox))
    Public Property Nome_Coluna_Salvar As String
        Get
            Return CType(GetValue(Nome_Coluna_SalvarProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Coluna_SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nao_Contem_VazioProperty As DependencyProperty = DependencyProperty.Register("Nao_Contem_Vazio", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Nao_Contem_Vazio As Boolean
        Get
            Return CType(GetValue(Nao_Contem_VazioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Nao_Contem_VazioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Enum_TipoProperty As DependencyProperty = DependencyProperty.Register("Enum_Tipo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Enum_Tipo As String
        Get
            Return CType(GetValue(Enum_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(Enum_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EstiloProperty As DependencyProperty = DependencyProperty.Register("Estilo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Estilo As String
        Get
            Return CType(GetValue(EstiloProperty), String)
        End Get
        Set(value As String)
            SetValue(EstiloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoBancoProperty As DependencyProperty = DependencyProperty.Register("TipoBanco", GetType(String), GetType(JaltaRioComboBox))
    Public Property TipoBanco As String
        Get
            Return CType(GetValue(TipoBancoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoBancoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PlaceholderProperty As DependencyProperty = DependencyProperty.Register("Placeholder", GetType(String), GetType(JaltaRioComboBox))
    Public Property Placeholder As String
        Get
            Return CType(GetValue(PlaceholderProperty), String)
        End Get
        Set(value As String)
            SetValue(PlaceholderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tecla_Pula_Com_ShiftProperty As DependencyProperty = DependencyProperty.Register("Tecla_Pula_Com_Shift", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tecla_Pula_Com_Shift As String
        Get
            Return CType(GetValue(Tecla_Pula_Com_ShiftProperty), String)
        End Get
        Set(value As String)
            SetValue(Tecla_Pula_Com_ShiftProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tecla_Pula_Sem_ShiftProperty As DependencyProperty = DependencyProperty.Register("Tecla_Pula_Sem_Shift", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tecla_Pula_Sem_Shift As String
        Get
            Return CType(GetValue(Tecla_Pula_Sem_ShiftProperty), String)
        End Get
        Set(value As String)
            SetValue(Tecla_Pula_Sem_ShiftProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Binding_DataFieldProperty As DependencyProperty = DependencyProperty.Register("Binding_DataField", GetType(String), GetType(JaltaRioComboBox))
    Public Property Binding_DataField As String
        Get
            Return CType(GetValue(Binding_DataFieldProperty), String)
        End Get
        Set(value As String)
            SetValue(Binding_DataFieldProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NaoSelecionar_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("NaoSelecionar_Obrigatorio", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property NaoSelecionar_Obrigatorio As Boolean
        Get
            Return CType(GetValue(NaoSelecionar_ObrigatorioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(NaoSelecionar_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InstrucaoProperty As DependencyProperty = DependencyProperty.Register("Instrucao", GetType(String), GetType(JaltaRioComboBox))
    Public Property Instrucao As String
        Get
            Return CType(GetValue(InstrucaoProperty), String)
        End Get
        Set(value As String)
            SetValue(InstrucaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Itens_SelecaoProperty As DependencyProperty = DependencyProperty.Register("Itens_Selecao", GetType(String), GetType(JaltaRioComboBox))
    Public Property Itens_Selecao As String
        Get
            Return CType(GetValue(Itens_SelecaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Itens_SelecaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_DisplayProperty As DependencyProperty = DependencyProperty.Register("Texto_Display", GetType(String), GetType(JaltaRioComboBox))
    Public Property Texto_Display As String
        Get
            Return CType(GetValue(Texto_DisplayProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_DisplayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplaysProperty As DependencyProperty = DependencyProperty.Register("Displays", GetType(String), GetType(JaltaRioComboBox))
    Public Property Displays As String
        Get
            Return CType(GetValue(DisplaysProperty), String)
        End Get
        Set(value As String)
            SetValue(DisplaysProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_DisplayProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Display", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tamanho_Display As String
        Get
            Return CType(GetValue(Tamanho_DisplayProperty), String)
        End Get
        Set(value As String)
            SetValue(Tamanho_DisplayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Caption_TextProperty As DependencyProperty = DependencyProperty.Register("Caption_Text", GetType(String), GetType(JaltaRioComboBox))
    Public Property Caption_Text As String
        Get
            Return CType(GetValue(Caption_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(Caption_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_NegritoProperty As DependencyProperty = DependencyProperty.Register("Fonte_Negrito", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Fonte_Negrito As Boolean
        Get
            Return CType(GetValue(Fonte_NegritoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Fonte_NegritoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_FonteProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Fonte", GetType(Double), GetType(JaltaRioComboBox))
    Public Property Tamanho_Fonte As Double
        Get
            Return CType(GetValue(Tamanho_FonteProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Tamanho_FonteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Canto_ArredondadoProperty As DependencyProperty = DependencyProperty.Register("Canto_Arredondado", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Canto_Arredondado As Boolean
        Get
            Return CType(GetValue(Canto_ArredondadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Canto_ArredondadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alinhamento_HorizontalProperty As DependencyProperty = DependencyProperty.Register("Alinhamento_Horizontal", GetType(String), GetType(JaltaRioComboBox))
    Public Property Alinhamento_Horizontal As String
        Get
            Return CType(GetValue(Alinhamento_HorizontalProperty), String)
        End Get
        Set(value As String)
            SetValue(Alinhamento_HorizontalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Decorador_TituloProperty As DependencyProperty = DependencyProperty.Register("Decorador_Titulo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Decorador_Titulo As String
        Get
            Return CType(GetValue(Decorador_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Decorador_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataEscolhidoCodigoProperty As DependencyProperty = DependencyProperty.Register("DataEscolhidoCodigo", GetType(Object), GetType(JaltaRioComboBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Valor_Mudou))
    Public Property DataEscolhidoCodigo As Object
        Get
            Return GetValue(DataEscolhidoCodigoProperty)
        End Get
        Set(value As Object)
            SetValue(DataEscolhidoCodigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Label As String
        Get
            Return CType(GetValue(LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorTituloProperty As DependencyProperty = DependencyProperty.Register("CorTitulo", GetType(Object), GetType(JaltaRioComboBox))
    Public Property CorTitulo As Object
        Get
            Return GetValue(CorTituloProperty)
        End Get
        Set(value As Object)
            SetValue(CorTituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItensSourceProperty As DependencyProperty = DependencyProperty.Register("ItensSource", GetType(Object), GetType(JaltaRioComboBox))
    Public Property ItensSource As Object
        Get
            Return GetValue(ItensSourceProperty)
        End Get
        Set(value As Object)
            SetValue(ItensSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Caption As String
        Get
            Return CType(GetValue(CaptionProperty), String)
        End Get
        Set(value As String)
            SetValue(CaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CampoValorProperty As DependencyProperty = DependencyProperty.Register("CampoValor", GetType(String), GetType(JaltaRioComboBox))
    Public Property CampoValor As String
        Get
            Return CType(GetValue(CampoValorProperty), String)
        End Get
        Set(value As String)
            SetValue(CampoValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CampoApresentacaoProperty As DependencyProperty = DependencyProperty.Register("CampoApresentacao", GetType(String), GetType(JaltaRioComboBox))
    Public Property CampoApresentacao As String
        Get
            Return CType(GetValue(CampoApresentacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(CampoApresentacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BorderVisibleProperty As DependencyProperty = DependencyProperty.Register("BorderVisible", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property BorderVisible As Boolean
        Get
            Return CType(GetValue(BorderVisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(BorderVisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectionOpacityProperty As DependencyProperty = DependencyProperty.Register("SelectionOpacity", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property SelectionOpacity As Integer
        Get
            Return CType(GetValue(SelectionOpacityProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(SelectionOpacityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IDProperty As DependencyProperty = DependencyProperty.Register("ID", GetType(String), GetType(JaltaRioComboBox))
    Public Property ID As String
        Get
            Return CType(GetValue(IDProperty), String)
        End Get
        Set(value As String)
            SetValue(IDProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Is_In_List_BoxProperty As DependencyProperty = DependencyProperty.Register("Is_In_List_Box", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Is_In_List_Box As Boolean
        Get
            Return CType(GetValue(Is_In_List_BoxProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Is_In_List_BoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsSource_EnumProperty As DependencyProperty = DependencyProperty.Register("ItemsSource_Enum", GetType(String), GetType(JaltaRioComboBox))
    Public Property ItemsSource_Enum As String
        Get
            Return CType(GetValue(ItemsSource_EnumProperty), String)
        End Get
        Set(value As String)
            SetValue(ItemsSource_EnumProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescricaoProperty As DependencyProperty = DependencyProperty.Register("Descricao", GetType(String), GetType(JaltaRioComboBox))
    Public Property Descricao As String
        Get
            Return CType(GetValue(DescricaoProperty), String)
        End Get
        Set(value As String)
            SetValue(DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EtapaProperty As DependencyProperty = DependencyProperty.Register("Etapa", GetType(String), GetType(JaltaRioComboBox))
    Public Property Etapa As String
        Get
            Return CType(GetValue(EtapaProperty), String)
        End Get
        Set(value As String)
            SetValue(EtapaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PrioridadeProperty As DependencyProperty = DependencyProperty.Register("Prioridade", GetType(String), GetType(JaltaRioComboBox))
    Public Property Prioridade As String
        Get
            Return CType(GetValue(PrioridadeProperty), String)
        End Get
        Set(value As String)
            SetValue(PrioridadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GrupoProperty As DependencyProperty = DependencyProperty.Register("Grupo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Grupo As String
        Get
            Return CType(GetValue(GrupoProperty), String)
        End Get
        Set(value As String)
            SetValue(GrupoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedCodValueProperty As DependencyProperty = DependencyProperty.Register("SelectedCodValue", GetType(String), GetType(JaltaRioComboBox))
    Public Property SelectedCodValue As String
        Get
            Return CType(GetValue(SelectedCodValueProperty), String)
        End Get
        Set(value As String)
            SetValue(SelectedCodValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Proibidos_Em_BrancoProperty As DependencyProperty = DependencyProperty.Register("Padrao_Proibidos_Em_Branco", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Padrao_Proibidos_Em_Branco As Boolean
        Get
            Return CType(GetValue(Padrao_Proibidos_Em_BrancoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Padrao_Proibidos_Em_BrancoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Zoom_aplicadoProperty As DependencyProperty = DependencyProperty.Register("Zoom_aplicado", GetType(Double), GetType(JaltaRioComboBox))
    Public Property Zoom_aplicado As Double
        Get
            Return CType(GetValue(Zoom_aplicadoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Zoom_aplicadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AjudaProperty As DependencyProperty = DependencyProperty.Register("Ajuda", GetType(String), GetType(JaltaRioComboBox))
    Public Property Ajuda As String
        Get
            Return CType(GetValue(AjudaProperty), String)
        End Get
        Set(value As String)
            SetValue(AjudaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CategoriaProperty As DependencyProperty = DependencyProperty.Register("Categoria", GetType(String), GetType(JaltaRioComboBox))
    Public Property Categoria As String
        Get
            Return CType(GetValue(CategoriaProperty), String)
        End Get
        Set(value As String)
            SetValue(CategoriaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ST_TituloProperty As DependencyProperty = DependencyProperty.Register("ST_Titulo", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property ST_Titulo As String
        Get
            Return CType(GetValue(ST_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(ST_TituloProperty, value)
        End Set
    End Property

    ''' <summary>The fixed list the box offers by itself, by its name (S9_Ambiente.Ambiente.Grupo_Dados: the kinds, classes and situations of the consumption bills).</summary>
    Public Shared ReadOnly Grupo_DadosProperty As DependencyProperty = DependencyProperty.Register("Grupo_Dados", GetType(String), GetType(JaltaRioComboBox),
        New PropertyMetadata(Nothing, Sub(d, e)
                                          Dim Lista = S9_Ambiente.Ambiente.Grupo_Dados(CStr(e.NewValue))
                                          If Lista IsNot Nothing Then CType(d, JaltaRioComboBox).ItemsSource = Lista
                                      End Sub))
    Public Property Grupo_Dados As String
        Get
            Return CType(GetValue(Grupo_DadosProperty), String)
        End Get
        Set(value As String)
            SetValue(Grupo_DadosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhes_Ordem_ServicoProperty As DependencyProperty = DependencyProperty.Register("Detalhes_Ordem_Servico", GetType(String), GetType(JaltaRioComboBox))
    Public Property Detalhes_Ordem_Servico As String
        Get
            Return CType(GetValue(Detalhes_Ordem_ServicoProperty), String)
        End Get
        Set(value As String)
            SetValue(Detalhes_Ordem_ServicoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Opcao_PadraoProperty As DependencyProperty = DependencyProperty.Register("Opcao_Padrao", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf Opcoes_Mudou))
    Public Property Opcao_Padrao As String
        Get
            Return CType(GetValue(Opcao_PadraoProperty), String)
        End Get
        Set(value As String)
            SetValue(Opcao_PadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly OpcoesProperty As DependencyProperty = DependencyProperty.Register("Opcoes", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf Opcoes_Mudou))
    Public Property Opcoes As String
        Get
            Return CType(GetValue(OpcoesProperty), String)
        End Get
        Set(value As String)
            SetValue(OpcoesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Auto_LookupProperty As DependencyProperty = DependencyProperty.Register("Auto_Lookup", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Auto_Lookup As Boolean
        Get
            Return CType(GetValue(Auto_LookupProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Auto_LookupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_PreenchimentoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Preenchimento", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tipo_Preenchimento As String
        Get
            Return CType(GetValue(Tipo_PreenchimentoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_PreenchimentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PreenchimentoProperty As DependencyProperty = DependencyProperty.Register("Preenchimento", GetType(String), GetType(JaltaRioComboBox))
    Public Property Preenchimento As String
        Get
            Return CType(GetValue(PreenchimentoProperty), String)
        End Get
        Set(value As String)
            SetValue(PreenchimentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alerta_IconeProperty As DependencyProperty = DependencyProperty.Register("Alerta_Icone", GetType(String), GetType(JaltaRioComboBox))
    Public Property Alerta_Icone As String
        Get
            Return CType(GetValue(Alerta_IconeProperty), String)
        End Get
        Set(value As String)
            SetValue(Alerta_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhes_Sub_TabelaProperty As DependencyProperty = DependencyProperty.Register("Detalhes_Sub_Tabela", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Detalhes_Sub_Tabela As Object
        Get
            Return GetValue(Detalhes_Sub_TabelaProperty)
        End Get
        Set(value As Object)
            SetValue(Detalhes_Sub_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Habilita_Proximo_Combo_EnterProperty As DependencyProperty = DependencyProperty.Register("Habilita_Proximo_Combo_Enter", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Habilita_Proximo_Combo_Enter As Boolean
        Get
            Return CType(GetValue(Habilita_Proximo_Combo_EnterProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Habilita_Proximo_Combo_EnterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Visibility_RowsCharacters_BarInferiorProperty As DependencyProperty = DependencyProperty.Register("Padrao_Visibility_RowsCharacters_BarInferior", GetType(String), GetType(JaltaRioComboBox))
    Public Property Padrao_Visibility_RowsCharacters_BarInferior As String
        Get
            Return CType(GetValue(Padrao_Visibility_RowsCharacters_BarInferiorProperty), String)
        End Get
        Set(value As String)
            SetValue(Padrao_Visibility_RowsCharacters_BarInferiorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhe_TabelaProperty As DependencyProperty = DependencyProperty.Register("Detalhe_Tabela", GetType(String), GetType(JaltaRioComboBox))
    Public Property Detalhe_Tabela As String
        Get
            Return CType(GetValue(Detalhe_TabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Detalhe_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsTextoPequenoGeralProperty As DependencyProperty = DependencyProperty.Register("IsTextoPequenoGeral", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property IsTextoPequenoGeral As Boolean
        Get
            Return CType(GetValue(IsTextoPequenoGeralProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsTextoPequenoGeralProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Items_ComboBox_TextProperty As DependencyProperty = DependencyProperty.Register("Items_ComboBox_Text", GetType(String), GetType(JaltaRioComboBox))
    Public Property Items_ComboBox_Text As String
        Get
            Return CType(GetValue(Items_ComboBox_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(Items_ComboBox_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsSourceBindingProperty As DependencyProperty = DependencyProperty.Register("ItemsSourceBinding", GetType(Object), GetType(JaltaRioComboBox))
    Public Property ItemsSourceBinding As Object
        Get
            Return GetValue(ItemsSourceBindingProperty)
        End Get
        Set(value As Object)
            SetValue(ItemsSourceBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedItemBindingProperty As DependencyProperty = DependencyProperty.Register("SelectedItemBinding", GetType(Object), GetType(JaltaRioComboBox))
    Public Property SelectedItemBinding As Object
        Get
            Return GetValue(SelectedItemBindingProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedItemBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValueBindingProperty As DependencyProperty = DependencyProperty.Register("SelectedValueBinding", GetType(Object), GetType(JaltaRioComboBox))
    Public Property SelectedValueBinding As Object
        Get
            Return GetValue(SelectedValueBindingProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedValueBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValueOriginalBindingProperty As DependencyProperty = DependencyProperty.Register("SelectedValueOriginalBinding", GetType(Object), GetType(JaltaRioComboBox))
    Public Property SelectedValueOriginalBinding As Object
        Get
            Return GetValue(SelectedValueOriginalBindingProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedValueOriginalBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Combo_DisplayProperty As DependencyProperty = DependencyProperty.Register("Combo_Display", GetType(String), GetType(JaltaRioComboBox))
    Public Property Combo_Display As String
        Get
            Return CType(GetValue(Combo_DisplayProperty), String)
        End Get
        Set(value As String)
            SetValue(Combo_DisplayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Combo_ValueProperty As DependencyProperty = DependencyProperty.Register("Combo_Value", GetType(String), GetType(JaltaRioComboBox))
    Public Property Combo_Value As String
        Get
            Return CType(GetValue(Combo_ValueProperty), String)
        End Get
        Set(value As String)
            SetValue(Combo_ValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValoresProperty As DependencyProperty = DependencyProperty.Register("Valores", GetType(String), GetType(JaltaRioComboBox))
    Public Property Valores As String
        Get
            Return CType(GetValue(ValoresProperty), String)
        End Get
        Set(value As String)
            SetValue(ValoresProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Combo_ButtonWidthProperty As DependencyProperty = DependencyProperty.Register("Combo_ButtonWidth", GetType(Double), GetType(JaltaRioComboBox))
    Public Property Combo_ButtonWidth As Double
        Get
            Return CType(GetValue(Combo_ButtonWidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Combo_ButtonWidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CodigoProperty As DependencyProperty = DependencyProperty.Register("Codigo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Codigo As String
        Get
            Return CType(GetValue(CodigoProperty), String)
        End Get
        Set(value As String)
            SetValue(CodigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EnumProperty As DependencyProperty = DependencyProperty.Register("Enum", GetType(String), GetType(JaltaRioComboBox))
    Public Property [Enum] As String
        Get
            Return CType(GetValue(EnumProperty), String)
        End Get
        Set(value As String)
            SetValue(EnumProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BindEnumProperty As DependencyProperty = DependencyProperty.Register("BindEnum", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property BindEnum As Boolean
        Get
            Return CType(GetValue(BindEnumProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(BindEnumProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_CampoProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Nome_Campo As String
        Get
            Return CType(GetValue(Nome_CampoProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_TooltipProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Tooltip", GetType(String), GetType(JaltaRioComboBox))
    Public Property Mensagem_Tooltip As String
        Get
            Return CType(GetValue(Mensagem_TooltipProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_TooltipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_PadraoProperty As DependencyProperty = DependencyProperty.Register("Texto_Padrao", GetType(String), GetType(JaltaRioComboBox))
    Public Property Texto_Padrao As String
        Get
            Return CType(GetValue(Texto_PadraoProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_PadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_Auto_CompleteProperty As DependencyProperty = DependencyProperty.Register("Texto_Auto_Complete", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Texto_Auto_Complete As Object
        Get
            Return GetValue(Texto_Auto_CompleteProperty)
        End Get
        Set(value As Object)
            SetValue(Texto_Auto_CompleteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_NomeProperty As DependencyProperty = DependencyProperty.Register("Campo_Nome", GetType(String), GetType(JaltaRioComboBox))
    Public Property Campo_Nome As String
        Get
            Return CType(GetValue(Campo_NomeProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_NomeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Bind_Control_PropertyProperty As DependencyProperty = DependencyProperty.Register("Campo_Bind_Control_Property", GetType(String), GetType(JaltaRioComboBox))
    Public Property Campo_Bind_Control_Property As String
        Get
            Return CType(GetValue(Campo_Bind_Control_PropertyProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Bind_Control_PropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Bind_Entity_PropertyProperty As DependencyProperty = DependencyProperty.Register("Campo_Bind_Entity_Property", GetType(String), GetType(JaltaRioComboBox))
    Public Property Campo_Bind_Entity_Property As String
        Get
            Return CType(GetValue(Campo_Bind_Entity_PropertyProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Bind_Entity_PropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Bind_TextProperty As DependencyProperty = DependencyProperty.Register("Campo_Bind_Text", GetType(String), GetType(JaltaRioComboBox))
    Public Property Campo_Bind_Text As String
        Get
            Return CType(GetValue(Campo_Bind_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Bind_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Costume_WidthProperty As DependencyProperty = DependencyProperty.Register("Costume_Width", GetType(Double), GetType(JaltaRioComboBox))
    Public Property Costume_Width As Double
        Get
            Return CType(GetValue(Costume_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Costume_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tool_Tip_MessageProperty As DependencyProperty = DependencyProperty.Register("Tool_Tip_Message", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tool_Tip_Message As String
        Get
            Return CType(GetValue(Tool_Tip_MessageProperty), String)
        End Get
        Set(value As String)
            SetValue(Tool_Tip_MessageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxLengthProperty As DependencyProperty = DependencyProperty.Register("MaxLength", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property MaxLength As Integer
        Get
            Return CType(GetValue(MaxLengthProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MaxLengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_EnableProperty As DependencyProperty = DependencyProperty.Register("Campo_Enable", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Campo_Enable As Boolean
        Get
            Return CType(GetValue(Campo_EnableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_EnableProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_VisibleProperty As DependencyProperty = DependencyProperty.Register("Campo_Visible", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Campo_Visible As Boolean
        Get
            Return CType(GetValue(Campo_VisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Bind_Text_Entity_PropertyProperty As DependencyProperty = DependencyProperty.Register("Campo_Bind_Text_Entity_Property", GetType(String), GetType(JaltaRioComboBox))
    Public Property Campo_Bind_Text_Entity_Property As String
        Get
            Return CType(GetValue(Campo_Bind_Text_Entity_PropertyProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Bind_Text_Entity_PropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioFontSizeProperty As DependencyProperty = DependencyProperty.Register("JaltaRioFontSize", GetType(Double), GetType(JaltaRioComboBox))
    Public Property JaltaRioFontSize As Double
        Get
            Return CType(GetValue(JaltaRioFontSizeProperty), Double)
        End Get
        Set(value As Double)
            SetValue(JaltaRioFontSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioFontWeightProperty As DependencyProperty = DependencyProperty.Register("JaltaRioFontWeight", GetType(String), GetType(JaltaRioComboBox))
    Public Property JaltaRioFontWeight As String
        Get
            Return CType(GetValue(JaltaRioFontWeightProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioFontWeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelDistanciaProperty As DependencyProperty = DependencyProperty.Register("LabelDistancia", GetType(String), GetType(JaltaRioComboBox))
    Public Property LabelDistancia As String
        Get
            Return CType(GetValue(LabelDistanciaProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelDistanciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTextProperty As DependencyProperty = DependencyProperty.Register("JaltaRioText", GetType(String), GetType(JaltaRioComboBox))
    Public Property JaltaRioText As String
        Get
            Return CType(GetValue(JaltaRioTextProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Enum_Personalizado_TipoProperty As DependencyProperty = DependencyProperty.Register("Enum_Personalizado_Tipo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Enum_Personalizado_Tipo As String
        Get
            Return CType(GetValue(Enum_Personalizado_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(Enum_Personalizado_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Headers_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Headers_Visibility", GetType(String), GetType(JaltaRioComboBox))
    Public Property Headers_Visibility As String
        Get
            Return CType(GetValue(Headers_VisibilityProperty), String)
        End Get
        Set(value As String)
            SetValue(Headers_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsSourceBinding_Member_PathProperty As DependencyProperty = DependencyProperty.Register("ItemsSourceBinding_Member_Path", GetType(String), GetType(JaltaRioComboBox))
    Public Property ItemsSourceBinding_Member_Path As String
        Get
            Return CType(GetValue(ItemsSourceBinding_Member_PathProperty), String)
        End Get
        Set(value As String)
            SetValue(ItemsSourceBinding_Member_PathProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsSourceBinding_Selected_Value_PathProperty As DependencyProperty = DependencyProperty.Register("ItemsSourceBinding_Selected_Value_Path", GetType(String), GetType(JaltaRioComboBox))
    Public Property ItemsSourceBinding_Selected_Value_Path As String
        Get
            Return CType(GetValue(ItemsSourceBinding_Selected_Value_PathProperty), String)
        End Get
        Set(value As String)
            SetValue(ItemsSourceBinding_Selected_Value_PathProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Items_Collection_BindingProperty As DependencyProperty = DependencyProperty.Register("Items_Collection_Binding", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Items_Collection_Binding As Object
        Get
            Return GetValue(Items_Collection_BindingProperty)
        End Get
        Set(value As Object)
            SetValue(Items_Collection_BindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selected_Value_BindingProperty As DependencyProperty = DependencyProperty.Register("Selected_Value_Binding", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Selected_Value_Binding As Object
        Get
            Return GetValue(Selected_Value_BindingProperty)
        End Get
        Set(value As Object)
            SetValue(Selected_Value_BindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selected_Value_ChangedProperty As DependencyProperty = DependencyProperty.Register("Selected_Value_Changed", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Selected_Value_Changed As Boolean
        Get
            Return CType(GetValue(Selected_Value_ChangedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Selected_Value_ChangedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_NomeProperty As DependencyProperty = DependencyProperty.Register("Text_Nome", GetType(String), GetType(JaltaRioComboBox))
    Public Property Text_Nome As String
        Get
            Return CType(GetValue(Text_NomeProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_NomeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_PyconProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Pycon", GetType(String), GetType(JaltaRioComboBox))
    Public Property Mensagem_Pycon As String
        Get
            Return CType(GetValue(Mensagem_PyconProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_PyconProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValue_BindingProperty As DependencyProperty = DependencyProperty.Register("SelectedValue_Binding", GetType(Object), GetType(JaltaRioComboBox))
    Public Property SelectedValue_Binding As Object
        Get
            Return GetValue(SelectedValue_BindingProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedValue_BindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValue_PathProperty As DependencyProperty = DependencyProperty.Register("SelectedValue_Path", GetType(String), GetType(JaltaRioComboBox))
    Public Property SelectedValue_Path As String
        Get
            Return CType(GetValue(SelectedValue_PathProperty), String)
        End Get
        Set(value As String)
            SetValue(SelectedValue_PathProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_TextProperty As DependencyProperty = DependencyProperty.Register("Label_Text", GetType(String), GetType(JaltaRioComboBox))
    Public Property Label_Text As String
        Get
            Return CType(GetValue(Label_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_ComboProperty As DependencyProperty = DependencyProperty.Register("Tipo_Combo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tipo_Combo As String
        Get
            Return CType(GetValue(Tipo_ComboProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_ComboProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StyleUniqueKeyProperty As DependencyProperty = DependencyProperty.Register("StyleUniqueKey", GetType(String), GetType(JaltaRioComboBox))
    Public Property StyleUniqueKey As String
        Get
            Return CType(GetValue(StyleUniqueKeyProperty), String)
        End Get
        Set(value As String)
            SetValue(StyleUniqueKeyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ComboPreFixoProperty As DependencyProperty = DependencyProperty.Register("ComboPreFixo", GetType(String), GetType(JaltaRioComboBox))
    Public Property ComboPreFixo As String
        Get
            Return CType(GetValue(ComboPreFixoProperty), String)
        End Get
        Set(value As String)
            SetValue(ComboPreFixoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SiglaProperty As DependencyProperty = DependencyProperty.Register("Sigla", GetType(String), GetType(JaltaRioComboBox))
    Public Property Sigla As String
        Get
            Return CType(GetValue(SiglaProperty), String)
        End Get
        Set(value As String)
            SetValue(SiglaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdentificacaoProperty As DependencyProperty = DependencyProperty.Register("Identificacao", GetType(String), GetType(JaltaRioComboBox))
    Public Property Identificacao As String
        Get
            Return CType(GetValue(IdentificacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(IdentificacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_PesquisaProperty As DependencyProperty = DependencyProperty.Register("Valor_Pesquisa", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Valor_Pesquisa As Object
        Get
            Return GetValue(Valor_PesquisaProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_PesquisaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_SelecionadoProperty As DependencyProperty = DependencyProperty.Register("Valor_Selecionado", GetType(String), GetType(JaltaRioComboBox))
    Public Property Valor_Selecionado As String
        Get
            Return CType(GetValue(Valor_SelecionadoProperty), String)
        End Get
        Set(value As String)
            SetValue(Valor_SelecionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_Escrita_ObjetoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Escrita_Objeto", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tipo_Escrita_Objeto As String
        Get
            Return CType(GetValue(Tipo_Escrita_ObjetoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_Escrita_ObjetoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_TipoProperty As DependencyProperty = DependencyProperty.Register("Icone_Tipo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Icone_Tipo As String
        Get
            Return CType(GetValue(Icone_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(Icone_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_Borda_FundoProperty As DependencyProperty = DependencyProperty.Register("Estilo_Borda_Fundo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Estilo_Borda_Fundo As String
        Get
            Return CType(GetValue(Estilo_Borda_FundoProperty), String)
        End Get
        Set(value As String)
            SetValue(Estilo_Borda_FundoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_Quando_NuloProperty As DependencyProperty = DependencyProperty.Register("Valor_Quando_Nulo", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property Valor_Quando_Nulo As Integer
        Get
            Return CType(GetValue(Valor_Quando_NuloProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Valor_Quando_NuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PadrãoProperty As DependencyProperty = DependencyProperty.Register("Padrão", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Padrão As Object
        Get
            Return GetValue(PadrãoProperty)
        End Get
        Set(value As Object)
            SetValue(PadrãoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EditavelProperty As DependencyProperty = DependencyProperty.Register("Editavel", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Editavel As Object
        Get
            Return GetValue(EditavelProperty)
        End Get
        Set(value As Object)
            SetValue(EditavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Apenas_LeituraProperty As DependencyProperty = DependencyProperty.Register("Apenas_Leitura", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Apenas_Leitura As Object
        Get
            Return GetValue(Apenas_LeituraProperty)
        End Get
        Set(value As Object)
            SetValue(Apenas_LeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_ValidacaoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Validacao", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tipo_Validacao As String
        Get
            Return CType(GetValue(Tipo_ValidacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_ValidacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Proximo_ControleProperty As DependencyProperty = DependencyProperty.Register("Foco_Proximo_Controle", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Foco_Proximo_Controle As Boolean
        Get
            Return CType(GetValue(Foco_Proximo_ControleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Foco_Proximo_ControleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Controle_AnteriorProperty As DependencyProperty = DependencyProperty.Register("Foco_Controle_Anterior", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Foco_Controle_Anterior As Object
        Get
            Return GetValue(Foco_Controle_AnteriorProperty)
        End Get
        Set(value As Object)
            SetValue(Foco_Controle_AnteriorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Comecar_Com_BrancoProperty As DependencyProperty = DependencyProperty.Register("Comecar_Com_Branco", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Comecar_Com_Branco As Boolean
        Get
            Return CType(GetValue(Comecar_Com_BrancoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Comecar_Com_BrancoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tabela_BoxProperty As DependencyProperty = DependencyProperty.Register("Tabela_Box", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tabela_Box As String
        Get
            Return CType(GetValue(Tabela_BoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Tabela_BoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_BoxProperty As DependencyProperty = DependencyProperty.Register("Coluna_Box", GetType(String), GetType(JaltaRioComboBox))
    Public Property Coluna_Box As String
        Get
            Return CType(GetValue(Coluna_BoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Coluna_BoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Display_NameProperty As DependencyProperty = DependencyProperty.Register("Display_Name", GetType(String), GetType(JaltaRioComboBox))
    Public Property Display_Name As String
        Get
            Return CType(GetValue(Display_NameProperty), String)
        End Get
        Set(value As String)
            SetValue(Display_NameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RotuloProperty As DependencyProperty = DependencyProperty.Register("Rotulo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Rotulo As String
        Get
            Return CType(GetValue(RotuloProperty), String)
        End Get
        Set(value As String)
            SetValue(RotuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(JaltaRioComboBox))
    Public Property Title As String
        Get
            Return CType(GetValue(TitleProperty), String)
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MyToolTipStyleProperty As DependencyProperty = DependencyProperty.Register("MyToolTipStyle", GetType(String), GetType(JaltaRioComboBox))
    Public Property MyToolTipStyle As String
        Get
            Return CType(GetValue(MyToolTipStyleProperty), String)
        End Get
        Set(value As String)
            SetValue(MyToolTipStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LetraMaiusculaProperty As DependencyProperty = DependencyProperty.Register("LetraMaiuscula", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property LetraMaiuscula As Boolean
        Get
            Return CType(GetValue(LetraMaiusculaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(LetraMaiusculaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipBackgroundProperty As DependencyProperty = DependencyProperty.Register("ToolTipBackground", GetType(String), GetType(JaltaRioComboBox))
    Public Property ToolTipBackground As String
        Get
            Return CType(GetValue(ToolTipBackgroundProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipBackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipLocationProperty As DependencyProperty = DependencyProperty.Register("ToolTipLocation", GetType(String), GetType(JaltaRioComboBox))
    Public Property ToolTipLocation As String
        Get
            Return CType(GetValue(ToolTipLocationProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipLocationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipStyleProperty As DependencyProperty = DependencyProperty.Register("ToolTipStyle", GetType(String), GetType(JaltaRioComboBox))
    Public Property ToolTipStyle As String
        Get
            Return CType(GetValue(ToolTipStyleProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescriptionProperty As DependencyProperty = DependencyProperty.Register("Description", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Description As Object
        Get
            Return GetValue(DescriptionProperty)
        End Get
        Set(value As Object)
            SetValue(DescriptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NavegaPorEntersProperty As DependencyProperty = DependencyProperty.Register("NavegaPorEnters", GetType(String), GetType(JaltaRioComboBox))
    Public Property NavegaPorEnters As String
        Get
            Return CType(GetValue(NavegaPorEntersProperty), String)
        End Get
        Set(value As String)
            SetValue(NavegaPorEntersProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PropriedadeProperty As DependencyProperty = DependencyProperty.Register("Propriedade", GetType(String), GetType(JaltaRioComboBox))
    Public Property Propriedade As String
        Get
            Return CType(GetValue(PropriedadeProperty), String)
        End Get
        Set(value As String)
            SetValue(PropriedadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_PreFixoProperty As DependencyProperty = DependencyProperty.Register("Label_PreFixo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Label_PreFixo As String
        Get
            Return CType(GetValue(Label_PreFixoProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_PreFixoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_WidthProperty As DependencyProperty = DependencyProperty.Register("Label_Width", GetType(Double), GetType(JaltaRioComboBox))
    Public Property Label_Width As Double
        Get
            Return CType(GetValue(Label_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Label_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelTextProperty As DependencyProperty = DependencyProperty.Register("LabelText", GetType(String), GetType(JaltaRioComboBox))
    Public Property LabelText As String
        Get
            Return CType(GetValue(LabelTextProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedItemPathProperty As DependencyProperty = DependencyProperty.Register("SelectedItemPath", GetType(String), GetType(JaltaRioComboBox))
    Public Property SelectedItemPath As String
        Get
            Return CType(GetValue(SelectedItemPathProperty), String)
        End Get
        Set(value As String)
            SetValue(SelectedItemPathProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_VazioProperty As DependencyProperty = DependencyProperty.Register("Exibir_Vazio", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Exibir_Vazio As Boolean
        Get
            Return CType(GetValue(Exibir_VazioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibir_VazioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_Erro_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_Obrigatorio", GetType(String), GetType(JaltaRioComboBox))
    Public Property Mensagem_Erro_Obrigatorio As String
        Get
            Return CType(GetValue(Mensagem_Erro_ObrigatorioProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_Erro_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tabela_OrigemProperty As DependencyProperty = DependencyProperty.Register("Tabela_Origem", GetType(Object), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).ItemsSource = CType(e.NewValue, IEnumerable)))
    Public Property Tabela_Origem As Object
        Get
            Return GetValue(Tabela_OrigemProperty)
        End Get
        Set(value As Object)
            SetValue(Tabela_OrigemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Enumerador_OrigemProperty As DependencyProperty = DependencyProperty.Register("Enumerador_Origem", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Enumerador_Origem As Object
        Get
            Return GetValue(Enumerador_OrigemProperty)
        End Get
        Set(value As Object)
            SetValue(Enumerador_OrigemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Propriedade_ValorProperty As DependencyProperty = DependencyProperty.Register("Propriedade_Valor", GetType(String), GetType(JaltaRioComboBox))
    Public Property Propriedade_Valor As String
        Get
            Return CType(GetValue(Propriedade_ValorProperty), String)
        End Get
        Set(value As String)
            SetValue(Propriedade_ValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Enumerador_ExibirProperty As DependencyProperty = DependencyProperty.Register("Enumerador_Exibir", GetType(String), GetType(JaltaRioComboBox))
    Public Property Enumerador_Exibir As String
        Get
            Return CType(GetValue(Enumerador_ExibirProperty), String)
        End Get
        Set(value As String)
            SetValue(Enumerador_ExibirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabNavigationProperty As DependencyProperty = DependencyProperty.Register("TabNavigation", GetType(String), GetType(JaltaRioComboBox))
    Public Property TabNavigation As String
        Get
            Return CType(GetValue(TabNavigationProperty), String)
        End Get
        Set(value As String)
            SetValue(TabNavigationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_EsquerdaProperty As DependencyProperty = DependencyProperty.Register("Label_Esquerda", GetType(String), GetType(JaltaRioComboBox))
    Public Property Label_Esquerda As String
        Get
            Return CType(GetValue(Label_EsquerdaProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_EsquerdaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Style_DetalheProperty As DependencyProperty = DependencyProperty.Register("Style_Detalhe", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Style_Detalhe As Object
        Get
            Return GetValue(Style_DetalheProperty)
        End Get
        Set(value As Object)
            SetValue(Style_DetalheProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_TituloProperty As DependencyProperty = DependencyProperty.Register("Texto_Titulo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Texto_Titulo As String
        Get
            Return CType(GetValue(Texto_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Proxima_Tecla_EnterProperty As DependencyProperty = DependencyProperty.Register("Proxima_Tecla_Enter", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Proxima_Tecla_Enter As Object
        Get
            Return GetValue(Proxima_Tecla_EnterProperty)
        End Get
        Set(value As Object)
            SetValue(Proxima_Tecla_EnterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_FocoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Foco", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tipo_Foco As String
        Get
            Return CType(GetValue(Tipo_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_Tela_InfoProperty As DependencyProperty = DependencyProperty.Register("Numero_Tela_Info", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property Numero_Tela_Info As Integer
        Get
            Return CType(GetValue(Numero_Tela_InfoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_Tela_InfoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Tradutor_Mensagem_Erro_ChaveProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Tradutor_Mensagem_Erro_Chave", GetType(String), GetType(JaltaRioComboBox))
    Public Property JaltaRio_Tradutor_Mensagem_Erro_Chave As String
        Get
            Return CType(GetValue(JaltaRio_Tradutor_Mensagem_Erro_ChaveProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRio_Tradutor_Mensagem_Erro_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Tradutor_ChaveProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Tradutor_Chave", GetType(String), GetType(JaltaRioComboBox))
    Public Property JaltaRio_Tradutor_Chave As String
        Get
            Return CType(GetValue(JaltaRio_Tradutor_ChaveProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRio_Tradutor_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Canto_RetoProperty As DependencyProperty = DependencyProperty.Register("Canto_Reto", GetType(String), GetType(JaltaRioComboBox))
    Public Property Canto_Reto As String
        Get
            Return CType(GetValue(Canto_RetoProperty), String)
        End Get
        Set(value As String)
            SetValue(Canto_RetoProperty, value)
        End Set
    End Property

    ''' <summary>The kind of list the box offers by itself: "Estado" lists the states (their abbreviations, the value chosen) and Exterior ("EX"), which the registers set for a foreign party.</summary>
    Public Shared ReadOnly Tipo_ComboBoxProperty As DependencyProperty = DependencyProperty.Register("Tipo_ComboBox", GetType(String), GetType(JaltaRioComboBox),
        New PropertyMetadata(Nothing, Sub(d, e) If String.Equals(CStr(e.NewValue), "Estado", StringComparison.OrdinalIgnoreCase) Then CType(d, JaltaRioComboBox).ItemsSource = Estados_E_Exterior))

    ''' <summary>The list Tipo_ComboBox="Estado" offers: the 27 states and Exterior.</summary>
    Private Shared ReadOnly Estados_E_Exterior As String() = S9_Ambiente.Ambiente.Estados_Brasil.Concat({JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Estados.Exterior)}).ToArray()
    Public Property Tipo_ComboBox As String
        Get
            Return CType(GetValue(Tipo_ComboBoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_ComboBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Binding_SelecionadoProperty As DependencyProperty = DependencyProperty.Register("Binding_Selecionado", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Binding_Selecionado As Object
        Get
            Return GetValue(Binding_SelecionadoProperty)
        End Get
        Set(value As Object)
            SetValue(Binding_SelecionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Obrigatorio", GetType(Object), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).Campo_Obrigatorio = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Obrigatorio As Object
        Get
            Return GetValue(ObrigatorioProperty)
        End Get
        Set(value As Object)
            SetValue(ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Cabecalho", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Cabecalho As Object
        Get
            Return GetValue(CabecalhoProperty)
        End Get
        Set(value As Object)
            SetValue(CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MargemEsquerdaProperty As DependencyProperty = DependencyProperty.Register("MargemEsquerda", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property MargemEsquerda As Integer
        Get
            Return CType(GetValue(MargemEsquerdaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MargemEsquerdaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CollectionWindowSearchModeProperty As DependencyProperty = DependencyProperty.Register("CollectionWindowSearchMode", GetType(String), GetType(JaltaRioComboBox))
    Public Property CollectionWindowSearchMode As String
        Get
            Return CType(GetValue(CollectionWindowSearchModeProperty), String)
        End Get
        Set(value As String)
            SetValue(CollectionWindowSearchModeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_LabelProperty As DependencyProperty = DependencyProperty.Register("Text_Label", GetType(String), GetType(JaltaRioComboBox))
    Public Property Text_Label As String
        Get
            Return CType(GetValue(Text_LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly KeepFocusProperty As DependencyProperty = DependencyProperty.Register("KeepFocus", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property KeepFocus As Boolean
        Get
            Return CType(GetValue(KeepFocusProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(KeepFocusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ModoApresentacaoProperty As DependencyProperty = DependencyProperty.Register("ModoApresentacao", GetType(String), GetType(JaltaRioComboBox))
    Public Property ModoApresentacao As String
        Get
            Return CType(GetValue(ModoApresentacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(ModoApresentacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsSourceBindProperty As DependencyProperty = DependencyProperty.Register("ItemsSourceBind", GetType(Object), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf Lista_Mudou))
    Public Property ItemsSourceBind As Object
        Get
            Return GetValue(ItemsSourceBindProperty)
        End Get
        Set(value As Object)
            SetValue(ItemsSourceBindProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValuePathBindProperty As DependencyProperty = DependencyProperty.Register("SelectedValuePathBind", GetType(Object), GetType(JaltaRioComboBox))
    Public Property SelectedValuePathBind As Object
        Get
            Return GetValue(SelectedValuePathBindProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedValuePathBindProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayMemberPathBindProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberPathBind", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).DisplayMemberPath = CStr(e.NewValue)))
    Public Property DisplayMemberPathBind As String
        Get
            Return CType(GetValue(DisplayMemberPathBindProperty), String)
        End Get
        Set(value As String)
            SetValue(DisplayMemberPathBindProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValueBindProperty As DependencyProperty = DependencyProperty.Register("SelectedValueBind", GetType(Object), GetType(JaltaRioComboBox))
    Public Property SelectedValueBind As Object
        Get
            Return GetValue(SelectedValueBindProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedValueBindProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoStringProperty As DependencyProperty = DependencyProperty.Register("TipoString", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property TipoString As Boolean
        Get
            Return CType(GetValue(TipoStringProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TipoStringProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Instrucao_PreenchimentoProperty As DependencyProperty = DependencyProperty.Register("Instrucao_Preenchimento", GetType(String), GetType(JaltaRioComboBox))
    Public Property Instrucao_Preenchimento As String
        Get
            Return CType(GetValue(Instrucao_PreenchimentoProperty), String)
        End Get
        Set(value As String)
            SetValue(Instrucao_PreenchimentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AllowNullProperty As DependencyProperty = DependencyProperty.Register("AllowNull", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property AllowNull As Boolean
        Get
            Return CType(GetValue(AllowNullProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AllowNullProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedItemBindProperty As DependencyProperty = DependencyProperty.Register("SelectedItemBind", GetType(Object), GetType(JaltaRioComboBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Item_Mudou))
    Public Property SelectedItemBind As Object
        Get
            Return GetValue(SelectedItemBindProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedItemBindProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ContornoProperty As DependencyProperty = DependencyProperty.Register("Contorno", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Contorno As Boolean
        Get
            Return CType(GetValue(ContornoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ContornoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Format_MateriaProperty As DependencyProperty = DependencyProperty.Register("Format_Materia", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property Format_Materia As Integer
        Get
            Return CType(GetValue(Format_MateriaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Format_MateriaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IEnum_ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("IEnum_ItemsSource", GetType(Object), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf IEnum_ItemsSource_Mudou))
    Public Property IEnum_ItemsSource As Object
        Get
            Return GetValue(IEnum_ItemsSourceProperty)
        End Get
        Set(value As Object)
            SetValue(IEnum_ItemsSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Maximum_DropDownItensProperty As DependencyProperty = DependencyProperty.Register("Maximum_DropDownItens", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property Maximum_DropDownItens As Integer
        Get
            Return CType(GetValue(Maximum_DropDownItensProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Maximum_DropDownItensProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NomeRegistryProperty As DependencyProperty = DependencyProperty.Register("NomeRegistry", GetType(String), GetType(JaltaRioComboBox))
    Public Property NomeRegistry As String
        Get
            Return CType(GetValue(NomeRegistryProperty), String)
        End Get
        Set(value As String)
            SetValue(NomeRegistryProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lista_CaptionProperty As DependencyProperty = DependencyProperty.Register("Lista_Caption", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf Lista_Caption_Mudou))
    Public Property Lista_Caption As String
        Get
            Return CType(GetValue(Lista_CaptionProperty), String)
        End Get
        Set(value As String)
            SetValue(Lista_CaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Troca_Index_CarregarProperty As DependencyProperty = DependencyProperty.Register("Troca_Index_Carregar", GetType(Boolean), GetType(JaltaRioComboBox), New PropertyMetadata(False, AddressOf Troca_Index_Carregar_Mudou))
    Public Property Troca_Index_Carregar As Boolean
        Get
            Return CType(GetValue(Troca_Index_CarregarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Troca_Index_CarregarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_AvisoProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Aviso", GetType(String), GetType(JaltaRioComboBox))
    Public Property Mensagem_Aviso As String
        Get
            Return CType(GetValue(Mensagem_AvisoProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_AvisoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Borda_FocoProperty As DependencyProperty = DependencyProperty.Register("Borda_Foco", GetType(String), GetType(JaltaRioComboBox))
    Public Property Borda_Foco As String
        Get
            Return CType(GetValue(Borda_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Borda_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_BuscaProperty As DependencyProperty = DependencyProperty.Register("Tipo_Busca", GetType(String), GetType(JaltaRioComboBox))
    Public Property Tipo_Busca As String
        Get
            Return CType(GetValue(Tipo_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_Erro_VisivelProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_Visivel", GetType(String), GetType(JaltaRioComboBox))
    Public Property Mensagem_Erro_Visivel As String
        Get
            Return CType(GetValue(Mensagem_Erro_VisivelProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_Erro_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Barra_Lateral_CorProperty As DependencyProperty = DependencyProperty.Register("Barra_Lateral_Cor", GetType(String), GetType(JaltaRioComboBox))
    Public Property Barra_Lateral_Cor As String
        Get
            Return CType(GetValue(Barra_Lateral_CorProperty), String)
        End Get
        Set(value As String)
            SetValue(Barra_Lateral_CorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Etiqueta", GetType(String), GetType(JaltaRioComboBox))
    Public Property Etiqueta As String
        Get
            Return CType(GetValue(EtiquetaProperty), String)
        End Get
        Set(value As String)
            SetValue(EtiquetaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorBordaProperty As DependencyProperty = DependencyProperty.Register("CorBorda", GetType(String), GetType(JaltaRioComboBox))
    Public Property CorBorda As String
        Get
            Return CType(GetValue(CorBordaProperty), String)
        End Get
        Set(value As String)
            SetValue(CorBordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowDescriptionProperty As DependencyProperty = DependencyProperty.Register("ShowDescription", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property ShowDescription As Boolean
        Get
            Return CType(GetValue(ShowDescriptionProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ShowDescriptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowImageProperty As DependencyProperty = DependencyProperty.Register("ShowImage", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property ShowImage As Boolean
        Get
            Return CType(GetValue(ShowImageProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ShowImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_TituloProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Titulo", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Mostrar_Titulo As Boolean
        Get
            Return CType(GetValue(Mostrar_TituloProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_TituloProperty As DependencyProperty = DependencyProperty.Register("Text_Titulo", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).Titulo = Convert.ToString(e.NewValue)))
    Public Property Text_Titulo As String
        Get
            Return CType(GetValue(Text_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoBaseProperty As DependencyProperty = DependencyProperty.Register("TamanhoBase", GetType(String), GetType(JaltaRioComboBox))
    Public Property TamanhoBase As String
        Get
            Return CType(GetValue(TamanhoBaseProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoBaseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_TextoProperty As DependencyProperty = DependencyProperty.Register("Titulo_Texto", GetType(String), GetType(JaltaRioComboBox))
    Public Property Titulo_Texto As String
        Get
            Return CType(GetValue(Titulo_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Titulo_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NumericoProperty As DependencyProperty = DependencyProperty.Register("Numerico", GetType(Boolean), GetType(JaltaRioComboBox), New PropertyMetadata(False, AddressOf Digitado_Mudou))
    Public Property Numerico As Boolean
        Get
            Return CType(GetValue(NumericoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(NumericoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TopDesignProperty As DependencyProperty = DependencyProperty.Register("TopDesign", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property TopDesign As Integer
        Get
            Return CType(GetValue(TopDesignProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TopDesignProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numerico_Apenas_InteiroProperty As DependencyProperty = DependencyProperty.Register("Numerico_Apenas_Inteiro", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Numerico_Apenas_Inteiro As Boolean
        Get
            Return CType(GetValue(Numerico_Apenas_InteiroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Numerico_Apenas_InteiroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BarTopProperty As DependencyProperty = DependencyProperty.Register("BarTop", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property BarTop As Integer
        Get
            Return CType(GetValue(BarTopProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(BarTopProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TopMensagemErroProperty As DependencyProperty = DependencyProperty.Register("TopMensagemErro", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property TopMensagemErro As Integer
        Get
            Return CType(GetValue(TopMensagemErroProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TopMensagemErroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TopMensagemAvisoProperty As DependencyProperty = DependencyProperty.Register("TopMensagemAviso", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property TopMensagemAviso As Integer
        Get
            Return CType(GetValue(TopMensagemAvisoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TopMensagemAvisoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numerico_Zero_a_EsquerdaProperty As DependencyProperty = DependencyProperty.Register("Numerico_Zero_a_Esquerda", GetType(Integer), GetType(JaltaRioComboBox))
    Public Property Numerico_Zero_a_Esquerda As Integer
        Get
            Return CType(GetValue(Numerico_Zero_a_EsquerdaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numerico_Zero_a_EsquerdaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Formato_TipoProperty As DependencyProperty = DependencyProperty.Register("Formato_Tipo", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, AddressOf Digitado_Mudou))
    Public Property Formato_Tipo As String
        Get
            Return CType(GetValue(Formato_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(Formato_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayTextProperty As DependencyProperty = DependencyProperty.Register("DisplayText", GetType(Object), GetType(JaltaRioComboBox))
    Public Property DisplayText As Object
        Get
            Return GetValue(DisplayTextProperty)
        End Get
        Set(value As Object)
            SetValue(DisplayTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemTestProperty As DependencyProperty = DependencyProperty.Register("ItemTest", GetType(Object), GetType(JaltaRioComboBox))
    Public Property ItemTest As Object
        Get
            Return GetValue(ItemTestProperty)
        End Get
        Set(value As Object)
            SetValue(ItemTestProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValue_FieldProperty As DependencyProperty = DependencyProperty.Register("SelectedValue_Field", GetType(Object), GetType(JaltaRioComboBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Valor_Mudou))
    Public Property SelectedValue_Field As Object
        Get
            Return GetValue(SelectedValue_FieldProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedValue_FieldProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValueMemberProperty As DependencyProperty = DependencyProperty.Register("ValueMember", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).SelectedValuePath = CStr(e.NewValue)))
    Public Property ValueMember As String
        Get
            Return CType(GetValue(ValueMemberProperty), String)
        End Get
        Set(value As String)
            SetValue(ValueMemberProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayMemberProperty As DependencyProperty = DependencyProperty.Register("DisplayMember", GetType(String), GetType(JaltaRioComboBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioComboBox).DisplayMemberPath = CStr(e.NewValue)))
    Public Property DisplayMember As String
        Get
            Return CType(GetValue(DisplayMemberProperty), String)
        End Get
        Set(value As String)
            SetValue(DisplayMemberProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_de_AjudaProperty As DependencyProperty = DependencyProperty.Register("Mensagem_de_Ajuda", GetType(String), GetType(JaltaRioComboBox))
    Public Property Mensagem_de_Ajuda As String
        Get
            Return CType(GetValue(Mensagem_de_AjudaProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_de_AjudaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Campo_LabelProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo_Label", GetType(String), GetType(JaltaRioComboBox))
    Public Property Nome_Campo_Label As String
        Get
            Return CType(GetValue(Nome_Campo_LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_Campo_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabProperty As DependencyProperty = DependencyProperty.Register("Tab", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Tab As Object
        Get
            Return GetValue(TabProperty)
        End Get
        Set(value As Object)
            SetValue(TabProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Indicador_Campos_ObrigatoriosProperty As DependencyProperty = DependencyProperty.Register("Indicador_Campos_Obrigatorios", GetType(String), GetType(JaltaRioComboBox))
    Public Property Indicador_Campos_Obrigatorios As String
        Get
            Return CType(GetValue(Indicador_Campos_ObrigatoriosProperty), String)
        End Get
        Set(value As String)
            SetValue(Indicador_Campos_ObrigatoriosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_CampoProperty As DependencyProperty = DependencyProperty.Register("Text_Campo", GetType(String), GetType(JaltaRioComboBox))
    Public Property Text_Campo As String
        Get
            Return CType(GetValue(Text_CampoProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_ValorProperty As DependencyProperty = DependencyProperty.Register("Text_Valor", GetType(String), GetType(JaltaRioComboBox))
    Public Property Text_Valor As String
        Get
            Return CType(GetValue(Text_ValorProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_ValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValue_PropriedadeFichaProperty As DependencyProperty = DependencyProperty.Register("SelectedValue_PropriedadeFicha", GetType(String), GetType(JaltaRioComboBox))
    Public Property SelectedValue_PropriedadeFicha As String
        Get
            Return CType(GetValue(SelectedValue_PropriedadeFichaProperty), String)
        End Get
        Set(value As String)
            SetValue(SelectedValue_PropriedadeFichaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValidationGroupProperty As DependencyProperty = DependencyProperty.Register("ValidationGroup", GetType(String), GetType(JaltaRioComboBox))
    Public Property ValidationGroup As String
        Get
            Return CType(GetValue(ValidationGroupProperty), String)
        End Get
        Set(value As String)
            SetValue(ValidationGroupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HabilitaBuscaProperty As DependencyProperty = DependencyProperty.Register("HabilitaBusca", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property HabilitaBusca As Boolean
        Get
            Return CType(GetValue(HabilitaBuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HabilitaBuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LimpaAutoCompleteNoLimparProperty As DependencyProperty = DependencyProperty.Register("LimpaAutoCompleteNoLimpar", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property LimpaAutoCompleteNoLimpar As Boolean
        Get
            Return CType(GetValue(LimpaAutoCompleteNoLimparProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(LimpaAutoCompleteNoLimparProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RetornaValorDiretoProperty As DependencyProperty = DependencyProperty.Register("RetornaValorDireto", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property RetornaValorDireto As Boolean
        Get
            Return CType(GetValue(RetornaValorDiretoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(RetornaValorDiretoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_HelpProperty As DependencyProperty = DependencyProperty.Register("IdealSoft_Help", GetType(String), GetType(JaltaRioComboBox))
    Public Property IdealSoft_Help As String
        Get
            Return CType(GetValue(IdealSoft_HelpProperty), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_HelpProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_ToolTip_1Property As DependencyProperty = DependencyProperty.Register("IdealSoft_ToolTip_1", GetType(String), GetType(JaltaRioComboBox))
    Public Property IdealSoft_ToolTip_1 As String
        Get
            Return CType(GetValue(IdealSoft_ToolTip_1Property), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_ToolTip_1Property, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_ToolTip_2Property As DependencyProperty = DependencyProperty.Register("IdealSoft_ToolTip_2", GetType(String), GetType(JaltaRioComboBox))
    Public Property IdealSoft_ToolTip_2 As String
        Get
            Return CType(GetValue(IdealSoft_ToolTip_2Property), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_ToolTip_2Property, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_ToolTip_3Property As DependencyProperty = DependencyProperty.Register("IdealSoft_ToolTip_3", GetType(String), GetType(JaltaRioComboBox))
    Public Property IdealSoft_ToolTip_3 As String
        Get
            Return CType(GetValue(IdealSoft_ToolTip_3Property), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_ToolTip_3Property, value)
        End Set
    End Property

    Public Shared ReadOnly Height_ModeProperty As DependencyProperty = DependencyProperty.Register("Height_Mode", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Height_Mode As Object
        Get
            Return GetValue(Height_ModeProperty)
        End Get
        Set(value As Object)
            SetValue(Height_ModeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_ComboBox_TypeProperty As DependencyProperty = DependencyProperty.Register("Text_ComboBox_Type", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Text_ComboBox_Type As Object
        Get
            Return GetValue(Text_ComboBox_TypeProperty)
        End Get
        Set(value As Object)
            SetValue(Text_ComboBox_TypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedValue_ComboBox_TypeProperty As DependencyProperty = DependencyProperty.Register("SelectedValue_ComboBox_Type", GetType(Object), GetType(JaltaRioComboBox))
    Public Property SelectedValue_ComboBox_Type As Object
        Get
            Return GetValue(SelectedValue_ComboBox_TypeProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedValue_ComboBox_TypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ChecavelProperty As DependencyProperty = DependencyProperty.Register("Checavel", GetType(Boolean), GetType(JaltaRioComboBox))
    Public Property Checavel As Boolean
        Get
            Return CType(GetValue(ChecavelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ChecavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextWrappingProperty As DependencyProperty = DependencyProperty.Register("TextWrapping", GetType(String), GetType(JaltaRioComboBox))
    Public Property TextWrapping As String
        Get
            Return CType(GetValue(TextWrappingProperty), String)
        End Get
        Set(value As String)
            SetValue(TextWrappingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_Help_PopupProperty As DependencyProperty = DependencyProperty.Register("Icone_Help_Popup", GetType(String), GetType(JaltaRioComboBox))
    Public Property Icone_Help_Popup As String
        Get
            Return CType(GetValue(Icone_Help_PopupProperty), String)
        End Get
        Set(value As String)
            SetValue(Icone_Help_PopupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioParametersProperty As DependencyProperty = DependencyProperty.Register("JaltaRioParameters", GetType(Object), GetType(JaltaRioComboBox))
    Public Property JaltaRioParameters As Object
        Get
            Return GetValue(JaltaRioParametersProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRioParametersProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDropDownButton_DropDownContentProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDropDownButton_DropDownContent", GetType(Object), GetType(JaltaRioComboBox))
    Public Property JaltaRioDropDownButton_DropDownContent As Object
        Get
            Return GetValue(JaltaRioDropDownButton_DropDownContentProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRioDropDownButton_DropDownContentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Linha_Tempo_Itens_TelaProperty As DependencyProperty = DependencyProperty.Register("Linha_Tempo_Itens_Tela", GetType(Object), GetType(JaltaRioComboBox))
    Public Property Linha_Tempo_Itens_Tela As Object
        Get
            Return GetValue(Linha_Tempo_Itens_TelaProperty)
        End Get
        Set(value As Object)
            SetValue(Linha_Tempo_Itens_TelaProperty, value)
        End Set
    End Property
    #End Region

End Class

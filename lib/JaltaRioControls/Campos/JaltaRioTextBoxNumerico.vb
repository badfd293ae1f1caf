''' <summary>
''' Campo numérico: o texto digitado vira o Valor (Decimal) e, ao sair do campo, volta formatado com as
''' casas decimais do campo; recusa o que não formaria um número válido e avisa um valor fora dos
''' limites (Valor_Minimo/Valor_Maximo).
''' </summary>
Public Class JaltaRioTextBoxNumerico
    Inherits JaltaRioTextBox

    Private _Atualizando As Boolean

    Public Sub New()
        HorizontalContentAlignment = HorizontalAlignment.Right
        Text = Regras_Numericas.Formatar(0D, Casas_Decimais)
    End Sub

    Public Shared ReadOnly Valor_ChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Valor_Changed", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(JaltaRioTextBoxNumerico))

    ''' <summary>O valor do campo mudou (digitação ou código).</summary>
    Public Custom Event Valor_Changed As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](Valor_ChangedEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](Valor_ChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Shared Shadows ReadOnly ValorProperty As DependencyProperty = DependencyProperty.Register("Valor", GetType(Decimal), GetType(JaltaRioTextBoxNumerico), New FrameworkPropertyMetadata(0D, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Valor_Mudou, AddressOf Valor_Coagir))
    Public Shared ReadOnly Casas_DecimaisProperty As DependencyProperty = DependencyProperty.Register("Casas_Decimais", GetType(Integer), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(2, AddressOf Formato_Mudou))
    Public Shared ReadOnly Casas_InteirasProperty As DependencyProperty = DependencyProperty.Register("Casas_Inteiras", GetType(Integer), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(0))
    Public Shared ReadOnly Valor_MinimoProperty As DependencyProperty = DependencyProperty.Register("Valor_Minimo", GetType(Decimal?), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing))
    Public Shared Shadows ReadOnly Valor_MaximoProperty As DependencyProperty = DependencyProperty.Register("Valor_Maximo", GetType(Decimal?), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing))

    ''' <summary>Valor do campo, arredondado às casas decimais.</summary>
    Public Shadows Property Valor As Decimal
        Get
            Return CDec(GetValue(ValorProperty))
        End Get
        Set(value As Decimal)
            SetValue(ValorProperty, value)
        End Set
    End Property

    Public Property Casas_Decimais As Integer
        Get
            Return CInt(GetValue(Casas_DecimaisProperty))
        End Get
        Set(value As Integer)
            SetValue(Casas_DecimaisProperty, value)
        End Set
    End Property

    ''' <summary>O mesmo que Casas_Decimais, como o XAML das telas o escreve.</summary>
    Public Property Decimais As Integer
        Get
            Return Casas_Decimais
        End Get
        Set(value As Integer)
            Casas_Decimais = value
        End Set
    End Property

    ''' <summary>Máximo de algarismos da parte inteira (0 = sem limite).</summary>
    Public Property Casas_Inteiras As Integer
        Get
            Return CInt(GetValue(Casas_InteirasProperty))
        End Get
        Set(value As Integer)
            SetValue(Casas_InteirasProperty, value)
        End Set
    End Property

    Public Property Valor_Minimo As Decimal?
        Get
            Return CType(GetValue(Valor_MinimoProperty), Decimal?)
        End Get
        Set(value As Decimal?)
            SetValue(Valor_MinimoProperty, value)
        End Set
    End Property

    Public Shadows Property Valor_Maximo As Decimal?
        Get
            Return CType(GetValue(Valor_MaximoProperty), Decimal?)
        End Get
        Set(value As Decimal?)
            SetValue(Valor_MaximoProperty, value)
        End Set
    End Property

    Private Shared Function Valor_Coagir(d As DependencyObject, Valor As Object) As Object
        Return Regras_Numericas.Arredondar(CDec(Valor), CType(d, JaltaRioTextBoxNumerico).Casas_Decimais)
    End Function

    Private Shared Sub Valor_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioTextBoxNumerico = CType(d, JaltaRioTextBoxNumerico)
        If Not Campo._Atualizando Then Campo.Mostrar_Valor()
        If BindingOperations.GetBindingExpression(Campo, Binding_Propriedade_DependenciaProperty) IsNot Nothing Then Campo.Binding_Propriedade_Dependencia = Campo.Valor
        Campo.RaiseEvent(New RoutedEventArgs(Valor_ChangedEvent, Campo))
    End Sub

    Private Shared Sub Formato_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioTextBoxNumerico = CType(d, JaltaRioTextBoxNumerico)
        Campo.CoerceValue(ValorProperty)
        If Not Campo.IsKeyboardFocusWithin Then Campo.Mostrar_Valor()
    End Sub

    Friend Sub Mostrar_Valor()
        _Atualizando = True
        Try
            ' SetCurrentValue mantém a ligação da tela com o texto: um valor local tomaria o lugar de uma ligação OneWay.
            SetCurrentValue(TextProperty, Regras_Numericas.Formatar_Para_Membro(Valor, Casas_Decimais, Text, Tipo_Do_Membro_Ligado()))
        Finally
            _Atualizando = False
        End Try
    End Sub

    ''' <summary>
    ''' O tipo do membro a que a tela liga o texto do campo (Nothing: sem ligação, ainda não achado ou por um conversor): a
    ''' ligação que atualiza ao sair do campo entrega a ele o texto que Mostrar_Valor deixa, que deve ser um que o tipo aceite.
    ''' </summary>
    Private Function Tipo_Do_Membro_Ligado() As Type
        Dim Ligacao As BindingExpression = GetBindingExpression(TextProperty)
        If Ligacao Is Nothing OrElse Ligacao.ResolvedSource Is Nothing OrElse Ligacao.ParentBinding.Converter IsNot Nothing OrElse
            String.IsNullOrEmpty(Ligacao.ResolvedSourcePropertyName) Then Return Nothing
        Return System.ComponentModel.TypeDescriptor.GetProperties(Ligacao.ResolvedSource)(Ligacao.ResolvedSourcePropertyName)?.PropertyType
    End Function

    ''' <summary>In the numeric field the Value is its Valor.</summary>
    Protected Overrides ReadOnly Property Propriedade_Value As DependencyProperty
        Get
            Return ValorProperty
        End Get
    End Property

    Protected Overrides Sub OnPreviewTextInput(e As TextCompositionEventArgs)
        If Not String.IsNullOrEmpty(e.Text) Then
            Dim Texto As String = e.Text
            Dim Separador As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            ' O ponto do teclado numérico entra como separador decimal.
            If Texto = "." AndAlso Separador = "," Then Texto = ","
            Dim Resultado As String = Text.Remove(SelectionStart, SelectionLength).Insert(SelectionStart, Texto)
            If Not Regras_Numericas.Digitacao_Valida(Resultado, Casas_Decimais, Aceita_Negativo_Valor(), Casas_Inteiras) Then
                e.Handled = True
                Return
            End If
            If Texto <> e.Text Then
                Dim Inicio As Integer = SelectionStart
                Text = Resultado
                CaretIndex = Inicio + Texto.Length
                e.Handled = True
                Return
            End If
        End If
        MyBase.OnPreviewTextInput(e)
    End Sub

    Private Function Aceita_Negativo_Valor() As Boolean
        If DependencyPropertyHelper.GetValueSource(Me, Aceita_NegativoProperty).BaseValueSource = BaseValueSource.Default Then
            Return Not (Valor_Minimo.HasValue AndAlso Valor_Minimo.Value >= 0)
        End If
        Return CBool(GetValue(Aceita_NegativoProperty))
    End Function

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        If _Atualizando Then Return
        _Atualizando = True
        Try
            Valor = Regras_Numericas.Converter(Text)
        Finally
            _Atualizando = False
        End Try
    End Sub

    Protected Overrides Sub OnGotKeyboardFocus(e As KeyboardFocusChangedEventArgs)
        MyBase.OnGotKeyboardFocus(e)
        SelectAll()
    End Sub

    Public Overrides Sub Sair_Do_Campo()
        MyBase.Sair_Do_Campo()
        Mostrar_Valor()
        If Regras_Validacao.Fora_Limites(Valor, Valor_Minimo, Valor_Maximo) Then
            Mensagem_Erro = Regras_Validacao.Mensagem_Fora_Limites(Titulo, Valor_Minimo, Valor_Maximo, Casas_Decimais)
        End If
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Sem_DecimaisProperty As DependencyProperty = DependencyProperty.Register("Sem_Decimais", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Sem_Decimais As Boolean
        Get
            Return CType(GetValue(Sem_DecimaisProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Sem_DecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextTypeProperty As DependencyProperty = DependencyProperty.Register("TextType", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property TextType As String
        Get
            Return CType(GetValue(TextTypeProperty), String)
        End Get
        Set(value As String)
            SetValue(TextTypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FieldNameProperty As DependencyProperty = DependencyProperty.Register("FieldName", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property FieldName As String
        Get
            Return CType(GetValue(FieldNameProperty), String)
        End Get
        Set(value As String)
            SetValue(FieldNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsDecimalProperty As DependencyProperty = DependencyProperty.Register("IsDecimal", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property IsDecimal As Boolean
        Get
            Return CType(GetValue(IsDecimalProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsDecimalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PrecisaoProperty As DependencyProperty = DependencyProperty.Register("Precisao", GetType(Object), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, JaltaRioTextBoxNumerico).Casas_Decimais = CInt(e.NewValue)))
    Public Property Precisao As Object
        Get
            Return GetValue(PrecisaoProperty)
        End Get
        Set(value As Object)
            SetValue(PrecisaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PorcentagemProperty As DependencyProperty = DependencyProperty.Register("Porcentagem", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Porcentagem As Boolean
        Get
            Return CType(GetValue(PorcentagemProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PorcentagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Codigo_InteiroProperty As DependencyProperty = DependencyProperty.Register("Codigo_Inteiro", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Codigo_Inteiro As Boolean
        Get
            Return CType(GetValue(Codigo_InteiroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Codigo_InteiroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Zoom_aplicadoProperty As DependencyProperty = DependencyProperty.Register("Zoom_aplicado", GetType(Double), GetType(JaltaRioTextBoxNumerico))
    Public Property Zoom_aplicado As Double
        Get
            Return CType(GetValue(Zoom_aplicadoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Zoom_aplicadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Separador_De_MilharProperty As DependencyProperty = DependencyProperty.Register("Separador_De_Milhar", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Separador_De_Milhar As Boolean
        Get
            Return CType(GetValue(Separador_De_MilharProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Separador_De_MilharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Comprimento_Maximo_CampoProperty As DependencyProperty = DependencyProperty.Register("Comprimento_Maximo_Campo", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Comprimento_Maximo_Campo As Integer
        Get
            Return CType(GetValue(Comprimento_Maximo_CampoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Comprimento_Maximo_CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly QuantidadeDecimaisProperty As DependencyProperty = DependencyProperty.Register("QuantidadeDecimais", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property QuantidadeDecimais As Integer
        Get
            Return CType(GetValue(QuantidadeDecimaisProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(QuantidadeDecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaximoProperty As DependencyProperty = DependencyProperty.Register("Maximo", GetType(String), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, JaltaRioTextBoxNumerico).Valor_Maximo = Regras_Numericas.Converter(Convert.ToString(e.NewValue))))
    Public Property Maximo As String
        Get
            Return CType(GetValue(MaximoProperty), String)
        End Get
        Set(value As String)
            SetValue(MaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoDeBuscaProperty As DependencyProperty = DependencyProperty.Register("TipoDeBusca", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property TipoDeBusca As String
        Get
            Return CType(GetValue(TipoDeBuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoDeBuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Apenas_PositivoProperty As DependencyProperty = DependencyProperty.Register("Apenas_Positivo", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Apenas_Positivo As Boolean
        Get
            Return CType(GetValue(Apenas_PositivoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Apenas_PositivoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_Casas_DecimaisProperty As DependencyProperty = DependencyProperty.Register("Numero_Casas_Decimais", GetType(Object), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, JaltaRioTextBoxNumerico).Casas_Decimais = CInt(e.NewValue)))
    Public Property Numero_Casas_Decimais As Object
        Get
            Return GetValue(Numero_Casas_DecimaisProperty)
        End Get
        Set(value As Object)
            SetValue(Numero_Casas_DecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validar_ZeroProperty As DependencyProperty = DependencyProperty.Register("Validar_Zero", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Validar_Zero As Boolean
        Get
            Return CType(GetValue(Validar_ZeroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Validar_ZeroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_Contagem_MaximaProperty As DependencyProperty = DependencyProperty.Register("Text_Contagem_Maxima", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Text_Contagem_Maxima As Integer
        Get
            Return CType(GetValue(Text_Contagem_MaximaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Text_Contagem_MaximaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numeric_MinValueProperty As DependencyProperty = DependencyProperty.Register("Numeric_MinValue", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Numeric_MinValue As Integer
        Get
            Return CType(GetValue(Numeric_MinValueProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numeric_MinValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numeric_MaxValueProperty As DependencyProperty = DependencyProperty.Register("Numeric_MaxValue", GetType(Double), GetType(JaltaRioTextBoxNumerico))
    Public Property Numeric_MaxValue As Double
        Get
            Return CType(GetValue(Numeric_MaxValueProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Numeric_MaxValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FormatProperty As DependencyProperty = DependencyProperty.Register("Format", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Format As String
        Get
            Return CType(GetValue(FormatProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Max_DigitsProperty As DependencyProperty = DependencyProperty.Register("Max_Digits", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Max_Digits As Integer
        Get
            Return CType(GetValue(Max_DigitsProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Max_DigitsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_TooltipProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Tooltip", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Mensagem_Tooltip As String
        Get
            Return CType(GetValue(Mensagem_TooltipProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_TooltipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PrependProperty As DependencyProperty = DependencyProperty.Register("Prepend", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Prepend As String
        Get
            Return CType(GetValue(PrependProperty), String)
        End Get
        Set(value As String)
            SetValue(PrependProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Eh_PercentualProperty As DependencyProperty = DependencyProperty.Register("Eh_Percentual", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Eh_Percentual As Boolean
        Get
            Return CType(GetValue(Eh_PercentualProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Eh_PercentualProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Unidade_MedidaProperty As DependencyProperty = DependencyProperty.Register("Unidade_Medida", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Unidade_Medida As String
        Get
            Return CType(GetValue(Unidade_MedidaProperty), String)
        End Get
        Set(value As String)
            SetValue(Unidade_MedidaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxValueProperty As DependencyProperty = DependencyProperty.Register("MaxValue", GetType(Object), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, JaltaRioTextBoxNumerico).Valor_Maximo = Regras_Numericas.Converter(Convert.ToString(e.NewValue))))
    Public Property MaxValue As Object
        Get
            Return GetValue(MaxValueProperty)
        End Get
        Set(value As Object)
            SetValue(MaxValueProperty, value)
        End Set
    End Property

    ''' <summary>A value bound both ways to the field: the field shows it and gives back the value typed.</summary>
    Public Shared ReadOnly Binding_Propriedade_DependenciaProperty As DependencyProperty = DependencyProperty.Register("Binding_Propriedade_Dependencia", GetType(Object), GetType(JaltaRioTextBoxNumerico),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, JaltaRioTextBoxNumerico).Valor = Convert.ToDecimal(e.NewValue)))
    Public Property Binding_Propriedade_Dependencia As Object
        Get
            Return GetValue(Binding_Propriedade_DependenciaProperty)
        End Get
        Set(value As Object)
            SetValue(Binding_Propriedade_DependenciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IntegerProperty As DependencyProperty = DependencyProperty.Register("Integer", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property [Integer] As Object
        Get
            Return GetValue(IntegerProperty)
        End Get
        Set(value As Object)
            SetValue(IntegerProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Total_DecimaisProperty As DependencyProperty = DependencyProperty.Register("Total_Decimais", GetType(Object), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing, Sub(d, e) If IsNumeric(e.NewValue) Then CType(d, JaltaRioTextBoxNumerico).Casas_Decimais = CInt(e.NewValue)))
    Public Property Total_Decimais As Object
        Get
            Return GetValue(Total_DecimaisProperty)
        End Get
        Set(value As Object)
            SetValue(Total_DecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MinimoProperty As DependencyProperty = DependencyProperty.Register("Minimo", GetType(String), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, JaltaRioTextBoxNumerico).Valor_Minimo = Regras_Numericas.Converter(Convert.ToString(e.NewValue))))
    Public Property Minimo As String
        Get
            Return CType(GetValue(MinimoProperty), String)
        End Get
        Set(value As String)
            SetValue(MinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IncrementoProperty As DependencyProperty = DependencyProperty.Register("Incremento", GetType(Double), GetType(JaltaRioTextBoxNumerico))
    Public Property Incremento As Double
        Get
            Return CType(GetValue(IncrementoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(IncrementoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostraBotaoLimparProperty As DependencyProperty = DependencyProperty.Register("MostraBotaoLimpar", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property MostraBotaoLimpar As Boolean
        Get
            Return CType(GetValue(MostraBotaoLimparProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostraBotaoLimparProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorMinimoProperty As DependencyProperty = DependencyProperty.Register("ValorMinimo", GetType(Object), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, JaltaRioTextBoxNumerico).Valor_Minimo = Regras_Numericas.Converter(Convert.ToString(e.NewValue))))
    Public Property ValorMinimo As Object
        Get
            Return GetValue(ValorMinimoProperty)
        End Get
        Set(value As Object)
            SetValue(ValorMinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CasasProperty As DependencyProperty = DependencyProperty.Register("Casas", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Casas As Integer
        Get
            Return CType(GetValue(CasasProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(CasasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alinha_ADireitaProperty As DependencyProperty = DependencyProperty.Register("Alinha_ADireita", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Alinha_ADireita As Boolean
        Get
            Return CType(GetValue(Alinha_ADireitaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Alinha_ADireitaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EscalaProperty As DependencyProperty = DependencyProperty.Register("Escala", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Escala As String
        Get
            Return CType(GetValue(EscalaProperty), String)
        End Get
        Set(value As String)
            SetValue(EscalaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EsconderValorDefaultProperty As DependencyProperty = DependencyProperty.Register("EsconderValorDefault", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property EsconderValorDefault As Boolean
        Get
            Return CType(GetValue(EsconderValorDefaultProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EsconderValorDefaultProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_DefaultProperty As DependencyProperty = DependencyProperty.Register("Valor_Default", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Valor_Default As Integer
        Get
            Return CType(GetValue(Valor_DefaultProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Valor_DefaultProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibirPercentualProperty As DependencyProperty = DependencyProperty.Register("ExibirPercentual", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property ExibirPercentual As Boolean
        Get
            Return CType(GetValue(ExibirPercentualProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibirPercentualProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ajuste_FormatacaoProperty As DependencyProperty = DependencyProperty.Register("Ajuste_Formatacao", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Ajuste_Formatacao As String
        Get
            Return CType(GetValue(Ajuste_FormatacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Ajuste_FormatacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LarguraProperty As DependencyProperty = DependencyProperty.Register("Largura", GetType(Double), GetType(JaltaRioTextBoxNumerico))
    Public Property Largura As Double
        Get
            Return CType(GetValue(LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AlturaProperty As DependencyProperty = DependencyProperty.Register("Altura", GetType(Double), GetType(JaltaRioTextBoxNumerico))
    Public Property Altura As Double
        Get
            Return CType(GetValue(AlturaProperty), Double)
        End Get
        Set(value As Double)
            SetValue(AlturaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_FonteProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Fonte", GetType(Double), GetType(JaltaRioTextBoxNumerico))
    Public Property Tamanho_Fonte As Double
        Get
            Return CType(GetValue(Tamanho_FonteProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Tamanho_FonteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoNumericoProperty As DependencyProperty = DependencyProperty.Register("TipoNumerico", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property TipoNumerico As String
        Get
            Return CType(GetValue(TipoNumericoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoNumericoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDropDownButton_IsOpenProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDropDownButton_IsOpen", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property JaltaRioDropDownButton_IsOpen As Object
        Get
            Return GetValue(JaltaRioDropDownButton_IsOpenProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRioDropDownButton_IsOpenProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioNumericUpDown_IncrementProperty As DependencyProperty = DependencyProperty.Register("JaltaRioNumericUpDown_Increment", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property JaltaRioNumericUpDown_Increment As Object
        Get
            Return GetValue(JaltaRioNumericUpDown_IncrementProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRioNumericUpDown_IncrementProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_do_SplashProperty As DependencyProperty = DependencyProperty.Register("Nome_do_Splash", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property Nome_do_Splash As Object
        Get
            Return GetValue(Nome_do_SplashProperty)
        End Get
        Set(value As Object)
            SetValue(Nome_do_SplashProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PadrãoProperty As DependencyProperty = DependencyProperty.Register("Padrão", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property Padrão As Object
        Get
            Return GetValue(PadrãoProperty)
        End Get
        Set(value As Object)
            SetValue(PadrãoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Editavel_ClickProperty As DependencyProperty = DependencyProperty.Register("Editavel_Click", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Editavel_Click As Boolean
        Get
            Return CType(GetValue(Editavel_ClickProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Editavel_ClickProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ControleVisivelProperty As DependencyProperty = DependencyProperty.Register("ControleVisivel", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property ControleVisivel As Object
        Get
            Return GetValue(ControleVisivelProperty)
        End Get
        Set(value As Object)
            SetValue(ControleVisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TAlinhamentoProperty As DependencyProperty = DependencyProperty.Register("TAlinhamento", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property TAlinhamento As String
        Get
            Return CType(GetValue(TAlinhamentoProperty), String)
        End Get
        Set(value As String)
            SetValue(TAlinhamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VerticalAnchorProperty As DependencyProperty = DependencyProperty.Register("VerticalAnchor", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property VerticalAnchor As String
        Get
            Return CType(GetValue(VerticalAnchorProperty), String)
        End Get
        Set(value As String)
            SetValue(VerticalAnchorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HorizontalAnchorProperty As DependencyProperty = DependencyProperty.Register("HorizontalAnchor", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property HorizontalAnchor As String
        Get
            Return CType(GetValue(HorizontalAnchorProperty), String)
        End Get
        Set(value As String)
            SetValue(HorizontalAnchorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TopProperty As DependencyProperty = DependencyProperty.Register("Top", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Top As Integer
        Get
            Return CType(GetValue(TopProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TopProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MoedaProperty As DependencyProperty = DependencyProperty.Register("Moeda", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Moeda As Boolean
        Get
            Return CType(GetValue(MoedaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MoedaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Propriedade_MaximaProperty As DependencyProperty = DependencyProperty.Register("Propriedade_Maxima", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Propriedade_Maxima As Integer
        Get
            Return CType(GetValue(Propriedade_MaximaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Propriedade_MaximaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Separador_MilharProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Separador_Milhar", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Mostrar_Separador_Milhar As Boolean
        Get
            Return CType(GetValue(Mostrar_Separador_MilharProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Separador_MilharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NumberDecimalDigitsProperty As DependencyProperty = DependencyProperty.Register("NumberDecimalDigits", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property NumberDecimalDigits As Integer
        Get
            Return CType(GetValue(NumberDecimalDigitsProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(NumberDecimalDigitsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaximumProperty As DependencyProperty = DependencyProperty.Register("Maximum", GetType(Object), GetType(JaltaRioTextBoxNumerico), New PropertyMetadata(Nothing, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, JaltaRioTextBoxNumerico).Valor_Maximo = Regras_Numericas.Converter(Convert.ToString(e.NewValue))))
    Public Property Maximum As Object
        Get
            Return GetValue(MaximumProperty)
        End Get
        Set(value As Object)
            SetValue(MaximumProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Font_TextoProperty As DependencyProperty = DependencyProperty.Register("Font_Texto", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property Font_Texto As Object
        Get
            Return GetValue(Font_TextoProperty)
        End Get
        Set(value As Object)
            SetValue(Font_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StringFormatProperty As DependencyProperty = DependencyProperty.Register("StringFormat", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property StringFormat As String
        Get
            Return CType(GetValue(StringFormatProperty), String)
        End Get
        Set(value As String)
            SetValue(StringFormatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorCampoVazioProperty As DependencyProperty = DependencyProperty.Register("ValorCampoVazio", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property ValorCampoVazio As Integer
        Get
            Return CType(GetValue(ValorCampoVazioProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(ValorCampoVazioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_TextBoxProperty As DependencyProperty = DependencyProperty.Register("Mascara_TextBox", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Mascara_TextBox As Integer
        Get
            Return CType(GetValue(Mascara_TextBoxProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Mascara_TextBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SomenteLeituraProperty As DependencyProperty = DependencyProperty.Register("SomenteLeitura", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property SomenteLeitura As Object
        Get
            Return GetValue(SomenteLeituraProperty)
        End Get
        Set(value As Object)
            SetValue(SomenteLeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Gerenciador_Menu_Botao_DireitoProperty As DependencyProperty = DependencyProperty.Register("Gerenciador_Menu_Botao_Direito", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property Gerenciador_Menu_Botao_Direito As Object
        Get
            Return GetValue(Gerenciador_Menu_Botao_DireitoProperty)
        End Get
        Set(value As Object)
            SetValue(Gerenciador_Menu_Botao_DireitoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FormatStringProperty As DependencyProperty = DependencyProperty.Register("FormatString", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property FormatString As String
        Get
            Return CType(GetValue(FormatStringProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatStringProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DecimalProperty As DependencyProperty = DependencyProperty.Register("Decimal", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property [Decimal] As Boolean
        Get
            Return CType(GetValue(DecimalProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(DecimalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly View_Alinhamento_HorizontalProperty As DependencyProperty = DependencyProperty.Register("View_Alinhamento_Horizontal", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property View_Alinhamento_Horizontal As String
        Get
            Return CType(GetValue(View_Alinhamento_HorizontalProperty), String)
        End Get
        Set(value As String)
            SetValue(View_Alinhamento_HorizontalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoMaximoPermitidoProperty As DependencyProperty = DependencyProperty.Register("TamanhoMaximoPermitido", GetType(Double), GetType(JaltaRioTextBoxNumerico))
    Public Property TamanhoMaximoPermitido As Double
        Get
            Return CType(GetValue(TamanhoMaximoPermitidoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(TamanhoMaximoPermitidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AceitaNegativoProperty As DependencyProperty = DependencyProperty.Register("AceitaNegativo", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property AceitaNegativo As Boolean
        Get
            Return CType(GetValue(AceitaNegativoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AceitaNegativoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InteiroProperty As DependencyProperty = DependencyProperty.Register("Inteiro", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Inteiro As Boolean
        Get
            Return CType(GetValue(InteiroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(InteiroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_InteirosProperty As DependencyProperty = DependencyProperty.Register("Numero_Inteiros", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Numero_Inteiros As Integer
        Get
            Return CType(GetValue(Numero_InteirosProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_InteirosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_AntigoProperty As DependencyProperty = DependencyProperty.Register("Valor_Antigo", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Valor_Antigo As Integer
        Get
            Return CType(GetValue(Valor_AntigoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Valor_AntigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SeparadorMilharProperty As DependencyProperty = DependencyProperty.Register("SeparadorMilhar", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property SeparadorMilhar As Boolean
        Get
            Return CType(GetValue(SeparadorMilharProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SeparadorMilharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_Recebe_ZeroProperty As DependencyProperty = DependencyProperty.Register("Valor_Recebe_Zero", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Valor_Recebe_Zero As String
        Get
            Return CType(GetValue(Valor_Recebe_ZeroProperty), String)
        End Get
        Set(value As String)
            SetValue(Valor_Recebe_ZeroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ctrl_Foco_EnterProperty As DependencyProperty = DependencyProperty.Register("Ctrl_Foco_Enter", GetType(Object), GetType(JaltaRioTextBoxNumerico))
    Public Property Ctrl_Foco_Enter As Object
        Get
            Return GetValue(Ctrl_Foco_EnterProperty)
        End Get
        Set(value As Object)
            SetValue(Ctrl_Foco_EnterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_Dois_DecimaisProperty As DependencyProperty = DependencyProperty.Register("Valor_Dois_Decimais", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Valor_Dois_Decimais As String
        Get
            Return CType(GetValue(Valor_Dois_DecimaisProperty), String)
        End Get
        Set(value As String)
            SetValue(Valor_Dois_DecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Graduacao_ImpressaoProperty As DependencyProperty = DependencyProperty.Register("Graduacao_Impressao", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Graduacao_Impressao As String
        Get
            Return CType(GetValue(Graduacao_ImpressaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Graduacao_ImpressaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Almoxarifado_Fonte_GrandeProperty As DependencyProperty = DependencyProperty.Register("Almoxarifado_Fonte_Grande", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Almoxarifado_Fonte_Grande As Boolean
        Get
            Return CType(GetValue(Almoxarifado_Fonte_GrandeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Almoxarifado_Fonte_GrandeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipos_Entradas_AutorizadasProperty As DependencyProperty = DependencyProperty.Register("Tipos_Entradas_Autorizadas", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Tipos_Entradas_Autorizadas As String
        Get
            Return CType(GetValue(Tipos_Entradas_AutorizadasProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipos_Entradas_AutorizadasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaximoDecimaisProperty As DependencyProperty = DependencyProperty.Register("MaximoDecimais", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property MaximoDecimais As Integer
        Get
            Return CType(GetValue(MaximoDecimaisProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MaximoDecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Borda_FocoProperty As DependencyProperty = DependencyProperty.Register("Borda_Foco", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Borda_Foco As String
        Get
            Return CType(GetValue(Borda_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Borda_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Barra_Lateral_CorProperty As DependencyProperty = DependencyProperty.Register("Barra_Lateral_Cor", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property Barra_Lateral_Cor As String
        Get
            Return CType(GetValue(Barra_Lateral_CorProperty), String)
        End Get
        Set(value As String)
            SetValue(Barra_Lateral_CorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_NumeroProperty As DependencyProperty = DependencyProperty.Register("Mascara_Numero", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Mascara_Numero As Integer
        Get
            Return CType(GetValue(Mascara_NumeroProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Mascara_NumeroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Qtd_Casas_InteiroProperty As DependencyProperty = DependencyProperty.Register("Qtd_Casas_Inteiro", GetType(Integer), GetType(JaltaRioTextBoxNumerico))
    Public Property Qtd_Casas_Inteiro As Integer
        Get
            Return CType(GetValue(Qtd_Casas_InteiroProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Qtd_Casas_InteiroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_AsteriscoProperty As DependencyProperty = DependencyProperty.Register("Exibir_Asterisco", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Exibir_Asterisco As Boolean
        Get
            Return CType(GetValue(Exibir_AsteriscoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibir_AsteriscoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsCurrencyFieldProperty As DependencyProperty = DependencyProperty.Register("IsCurrencyField", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property IsCurrencyField As Boolean
        Get
            Return CType(GetValue(IsCurrencyFieldProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsCurrencyFieldProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValidationGroupProperty As DependencyProperty = DependencyProperty.Register("ValidationGroup", GetType(String), GetType(JaltaRioTextBoxNumerico))
    Public Property ValidationGroup As String
        Get
            Return CType(GetValue(ValidationGroupProperty), String)
        End Get
        Set(value As String)
            SetValue(ValidationGroupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Formatar_Casas_DecimaisProperty As DependencyProperty = DependencyProperty.Register("Formatar_Casas_Decimais", GetType(Boolean), GetType(JaltaRioTextBoxNumerico))
    Public Property Formatar_Casas_Decimais As Boolean
        Get
            Return CType(GetValue(Formatar_Casas_DecimaisProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Formatar_Casas_DecimaisProperty, value)
        End Set
    End Property
    #End Region

End Class

''' <summary>
''' Botão das telas. Texto/Text viram o conteúdo quando o XAML não dá outro; Imagem e Tipo ficam para
''' o estilo do botão mostrar.
''' </summary>
Public Class JaltaRioButton
    Inherits Button
    Implements IJaltaRioControleBasico, IControle_Text_Align

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioButton), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioButton), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))
    Public Shared ReadOnly Tamanho_Imagem_TextblockProperty As DependencyProperty = DependencyProperty.RegisterAttached("Tamanho_Imagem_Textblock", GetType(Double), GetType(JaltaRioButton), New PropertyMetadata(Double.NaN))

    ''' <summary>Texto do botão.</summary>
    Public Property Texto As String
        Get
            Return CStr(GetValue(TextoProperty))
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Private Shared Sub Texto_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Botao As JaltaRioButton = CType(d, JaltaRioButton)
        If Botao.Content Is Nothing OrElse TypeOf Botao.Content Is String AndAlso CStr(Botao.Content) = CStr(e.OldValue) Then Botao.Content = e.NewValue
    End Sub

    ''' <summary>Tamanho da imagem que o modelo do botão põe ao lado do texto.</summary>
    Public Shared Function GetTamanho_Imagem_Textblock(Elemento As DependencyObject) As Double
        Return CDbl(Elemento.GetValue(Tamanho_Imagem_TextblockProperty))
    End Function
    Public Shared Sub SetTamanho_Imagem_Textblock(Elemento As DependencyObject, Valor As Double)
        Elemento.SetValue(Tamanho_Imagem_TextblockProperty, Valor)
    End Sub

    ''' <summary>Esconde o botão esmaecendo-o no tempo dado (ms).</summary>
    Public Sub Ocultar(Optional Tempo As Integer = 200, Optional Atraso As Integer = 0)
        JaltaRio_Funcoes.Extensoes_Opacidade.Ocultar(Me, Tempo, Atraso)
    End Sub

    ''' <summary>Sem outro conteúdo, o botão mostra a imagem (figura ou caminho) dada em Imagem.</summary>
    Friend Sub Mostrar_Imagem(Valor As Object)
        If Content IsNot Nothing AndAlso Not TypeOf Content Is Image Then Return
        Dim Figura As ImageSource = TryCast(Valor, ImageSource)
        If Figura Is Nothing AndAlso TypeOf Valor Is String AndAlso CStr(Valor) <> "" Then
            Try
                Figura = CType(New ImageSourceConverter().ConvertFromString(CStr(Valor)), ImageSource)
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UriFormatException OrElse TypeOf ex Is NotSupportedException
                Figura = Nothing
            End Try
        End If
        Content = If(Figura Is Nothing, Nothing, New Image With {.Source = Figura, .Stretch = Stretch.Uniform})
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly SlotProperty As DependencyProperty = DependencyProperty.Register("Slot", GetType(Integer), GetType(JaltaRioButton))
    Public Property Slot As Integer
        Get
            Return CType(GetValue(SlotProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(SlotProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Metodo_AcessoProperty As DependencyProperty = DependencyProperty.Register("Metodo_Acesso", GetType(String), GetType(JaltaRioButton))
    Public Property Metodo_Acesso As String
        Get
            Return CType(GetValue(Metodo_AcessoProperty), String)
        End Get
        Set(value As String)
            SetValue(Metodo_AcessoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tag_KeysProperty As DependencyProperty = DependencyProperty.Register("Tag_Keys", GetType(String), GetType(JaltaRioButton))
    Public Property Tag_Keys As String
        Get
            Return CType(GetValue(Tag_KeysProperty), String)
        End Get
        Set(value As String)
            SetValue(Tag_KeysProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_TextoProperty As DependencyProperty = DependencyProperty.Register("Button_Texto", GetType(String), GetType(JaltaRioButton))
    Public Property Button_Texto As String
        Get
            Return CType(GetValue(Button_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Button_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_Texto_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Button_Texto_Tamanho", GetType(String), GetType(JaltaRioButton))
    Public Property Button_Texto_Tamanho As String
        Get
            Return CType(GetValue(Button_Texto_TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(Button_Texto_TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_FocoProperty As DependencyProperty = DependencyProperty.Register("Button_Foco", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Button_Foco As Boolean
        Get
            Return CType(GetValue(Button_FocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Button_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Button_Tamanho", GetType(String), GetType(JaltaRioButton))
    Public Property Button_Tamanho As String
        Get
            Return CType(GetValue(Button_TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(Button_TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_CancelarProperty As DependencyProperty = DependencyProperty.Register("Button_Cancelar", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Button_Cancelar As Boolean
        Get
            Return CType(GetValue(Button_CancelarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Button_CancelarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Button_VermelhoProperty As DependencyProperty = DependencyProperty.Register("Button_Vermelho", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Button_Vermelho As Boolean
        Get
            Return CType(GetValue(Button_VermelhoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Button_VermelhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemProperty As DependencyProperty = DependencyProperty.Register("Imagem", GetType(Object), GetType(JaltaRioButton), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioButton).Mostrar_Imagem(e.NewValue)))
    Public Property Imagem As Object
        Get
            Return GetValue(ImagemProperty)
        End Get
        Set(value As Object)
            SetValue(ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioButton))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EstiloProperty As DependencyProperty = DependencyProperty.Register("Estilo", GetType(String), GetType(JaltaRioButton))
    Public Property Estilo As String
        Get
            Return CType(GetValue(EstiloProperty), String)
        End Get
        Set(value As String)
            SetValue(EstiloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemEstiloProperty As DependencyProperty = DependencyProperty.Register("ImagemEstilo", GetType(Boolean), GetType(JaltaRioButton))
    Public Property ImagemEstilo As Boolean
        Get
            Return CType(GetValue(ImagemEstiloProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ImagemEstiloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconeProperty As DependencyProperty = DependencyProperty.Register("Icone", GetType(Object), GetType(JaltaRioButton))
    Public Property Icone As Object
        Get
            Return GetValue(IconeProperty)
        End Get
        Set(value As Object)
            SetValue(IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alinhamento_VerticalProperty As DependencyProperty = DependencyProperty.Register("Alinhamento_Vertical", GetType(String), GetType(JaltaRioButton))
    Public Property Alinhamento_Vertical As String
        Get
            Return CType(GetValue(Alinhamento_VerticalProperty), String)
        End Get
        Set(value As String)
            SetValue(Alinhamento_VerticalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageHeightProperty As DependencyProperty = DependencyProperty.Register("ImageHeight", GetType(Double), GetType(JaltaRioButton))
    Public Property ImageHeight As Double
        Get
            Return CType(GetValue(ImageHeightProperty), Double)
        End Get
        Set(value As Double)
            SetValue(ImageHeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageWidthProperty As DependencyProperty = DependencyProperty.Register("ImageWidth", GetType(Double), GetType(JaltaRioButton))
    Public Property ImageWidth As Double
        Get
            Return CType(GetValue(ImageWidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(ImageWidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageSourceProperty As DependencyProperty = DependencyProperty.Register("ImageSource", GetType(String), GetType(JaltaRioButton))
    Public Property ImageSource As String
        Get
            Return CType(GetValue(ImageSourceProperty), String)
        End Get
        Set(value As String)
            SetValue(ImageSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioButton))
    Public Property Titulo As String
        Get
            Return CType(GetValue(TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemOrientationProperty As DependencyProperty = DependencyProperty.Register("ImagemOrientation", GetType(String), GetType(JaltaRioButton))
    Public Property ImagemOrientation As String
        Get
            Return CType(GetValue(ImagemOrientationProperty), String)
        End Get
        Set(value As String)
            SetValue(ImagemOrientationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemDimensaoProperty As DependencyProperty = DependencyProperty.Register("ImagemDimensao", GetType(Integer), GetType(JaltaRioButton))
    Public Property ImagemDimensao As Integer
        Get
            Return CType(GetValue(ImagemDimensaoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(ImagemDimensaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemAlinhamentoProperty As DependencyProperty = DependencyProperty.Register("ImagemAlinhamento", GetType(String), GetType(JaltaRioButton))
    Public Property ImagemAlinhamento As String
        Get
            Return CType(GetValue(ImagemAlinhamentoProperty), String)
        End Get
        Set(value As String)
            SetValue(ImagemAlinhamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ApelidoProperty As DependencyProperty = DependencyProperty.Register("Apelido", GetType(String), GetType(JaltaRioButton))
    Public Property Apelido As String
        Get
            Return CType(GetValue(ApelidoProperty), String)
        End Get
        Set(value As String)
            SetValue(ApelidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoAnimacaoProperty As DependencyProperty = DependencyProperty.Register("TipoAnimacao", GetType(String), GetType(JaltaRioButton))
    Public Property TipoAnimacao As String
        Get
            Return CType(GetValue(TipoAnimacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoAnimacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SizeModeProperty As DependencyProperty = DependencyProperty.Register("SizeMode", GetType(String), GetType(JaltaRioButton))
    Public Property SizeMode As String
        Get
            Return CType(GetValue(SizeModeProperty), String)
        End Get
        Set(value As String)
            SetValue(SizeModeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AjudaProperty As DependencyProperty = DependencyProperty.Register("Ajuda", GetType(String), GetType(JaltaRioButton))
    Public Property Ajuda As String
        Get
            Return CType(GetValue(AjudaProperty), String)
        End Get
        Set(value As String)
            SetValue(AjudaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Etiqueta", GetType(String), GetType(JaltaRioButton))
    Public Property Etiqueta As String
        Get
            Return CType(GetValue(EtiquetaProperty), String)
        End Get
        Set(value As String)
            SetValue(EtiquetaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Etiqueta_FixaProperty As DependencyProperty = DependencyProperty.Register("Etiqueta_Fixa", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Etiqueta_Fixa As Boolean
        Get
            Return CType(GetValue(Etiqueta_FixaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Etiqueta_FixaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibir_EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Exibir_Etiqueta", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Exibir_Etiqueta As Boolean
        Get
            Return CType(GetValue(Exibir_EtiquetaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibir_EtiquetaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Orientacao_EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Orientacao_Etiqueta", GetType(String), GetType(JaltaRioButton))
    Public Property Orientacao_Etiqueta As String
        Get
            Return CType(GetValue(Orientacao_EtiquetaProperty), String)
        End Get
        Set(value As String)
            SetValue(Orientacao_EtiquetaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Classe_SharpProperty As DependencyProperty = DependencyProperty.Register("Classe_Sharp", GetType(Object), GetType(JaltaRioButton))
    Public Property Classe_Sharp As Object
        Get
            Return GetValue(Classe_SharpProperty)
        End Get
        Set(value As Object)
            SetValue(Classe_SharpProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_BotaoProperty As DependencyProperty = DependencyProperty.Register("Cor_Botao", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Botao As Object
        Get
            Return GetValue(Cor_BotaoProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTooltipProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTooltip", GetType(String), GetType(JaltaRioButton))
    Public Property JaltaRioTooltip As String
        Get
            Return CType(GetValue(JaltaRioTooltipProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTooltipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IDProperty As DependencyProperty = DependencyProperty.Register("ID", GetType(String), GetType(JaltaRioButton))
    Public Property ID As String
        Get
            Return CType(GetValue(IDProperty), String)
        End Get
        Set(value As String)
            SetValue(IDProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoProperty As DependencyProperty = DependencyProperty.Register("Tipo", GetType(String), GetType(JaltaRioButton))
    Public Property Tipo As String
        Get
            Return CType(GetValue(TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RotuloProperty As DependencyProperty = DependencyProperty.Register("Rotulo", GetType(String), GetType(JaltaRioButton))
    Public Property Rotulo As String
        Get
            Return CType(GetValue(RotuloProperty), String)
        End Get
        Set(value As String)
            SetValue(RotuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PrioridadeProperty As DependencyProperty = DependencyProperty.Register("Prioridade", GetType(String), GetType(JaltaRioButton))
    Public Property Prioridade As String
        Get
            Return CType(GetValue(PrioridadeProperty), String)
        End Get
        Set(value As String)
            SetValue(PrioridadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescricaoProperty As DependencyProperty = DependencyProperty.Register("Descricao", GetType(String), GetType(JaltaRioButton))
    Public Property Descricao As String
        Get
            Return CType(GetValue(DescricaoProperty), String)
        End Get
        Set(value As String)
            SetValue(DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconNameProperty As DependencyProperty = DependencyProperty.Register("IconName", GetType(String), GetType(JaltaRioButton))
    Public Property IconName As String
        Get
            Return CType(GetValue(IconNameProperty), String)
        End Get
        Set(value As String)
            SetValue(IconNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GrupoProperty As DependencyProperty = DependencyProperty.Register("Grupo", GetType(Object), GetType(JaltaRioButton))
    Public Property Grupo As Object
        Get
            Return GetValue(GrupoProperty)
        End Get
        Set(value As Object)
            SetValue(GrupoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhes_Ordem_ServicoProperty As DependencyProperty = DependencyProperty.Register("Detalhes_Ordem_Servico", GetType(String), GetType(JaltaRioButton))
    Public Property Detalhes_Ordem_Servico As String
        Get
            Return CType(GetValue(Detalhes_Ordem_ServicoProperty), String)
        End Get
        Set(value As String)
            SetValue(Detalhes_Ordem_ServicoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostrarTooltip_ImagemProperty As DependencyProperty = DependencyProperty.Register("MostrarTooltip_Imagem", GetType(Boolean), GetType(JaltaRioButton))
    Public Property MostrarTooltip_Imagem As Boolean
        Get
            Return CType(GetValue(MostrarTooltip_ImagemProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostrarTooltip_ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tooltip_ImagemProperty As DependencyProperty = DependencyProperty.Register("Tooltip_Imagem", GetType(String), GetType(JaltaRioButton))
    Public Property Tooltip_Imagem As String
        Get
            Return CType(GetValue(Tooltip_ImagemProperty), String)
        End Get
        Set(value As String)
            SetValue(Tooltip_ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ActivatedProperty As DependencyProperty = DependencyProperty.Register("Activated", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Activated As Boolean
        Get
            Return CType(GetValue(ActivatedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ActivatedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_ImagemProperty As DependencyProperty = DependencyProperty.Register("Nome_Imagem", GetType(String), GetType(JaltaRioButton))
    Public Property Nome_Imagem As String
        Get
            Return CType(GetValue(Nome_ImagemProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MensagemProperty As DependencyProperty = DependencyProperty.Register("Mensagem", GetType(String), GetType(JaltaRioButton))
    Public Property Mensagem As String
        Get
            Return CType(GetValue(MensagemProperty), String)
        End Get
        Set(value As String)
            SetValue(MensagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DesenharBordaProperty As DependencyProperty = DependencyProperty.Register("DesenharBorda", GetType(Boolean), GetType(JaltaRioButton))
    Public Property DesenharBorda As Boolean
        Get
            Return CType(GetValue(DesenharBordaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(DesenharBordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Raio_XProperty As DependencyProperty = DependencyProperty.Register("Raio_X", GetType(Integer), GetType(JaltaRioButton))
    Public Property Raio_X As Integer
        Get
            Return CType(GetValue(Raio_XProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Raio_XProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Raio_YProperty As DependencyProperty = DependencyProperty.Register("Raio_Y", GetType(Integer), GetType(JaltaRioButton))
    Public Property Raio_Y As Integer
        Get
            Return CType(GetValue(Raio_YProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Raio_YProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Classe_BordaProperty As DependencyProperty = DependencyProperty.Register("Classe_Borda", GetType(String), GetType(JaltaRioButton))
    Public Property Classe_Borda As String
        Get
            Return CType(GetValue(Classe_BordaProperty), String)
        End Get
        Set(value As String)
            SetValue(Classe_BordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AlturaBordaProperty As DependencyProperty = DependencyProperty.Register("AlturaBorda", GetType(Double), GetType(JaltaRioButton))
    Public Property AlturaBorda As Double
        Get
            Return CType(GetValue(AlturaBordaProperty), Double)
        End Get
        Set(value As Double)
            SetValue(AlturaBordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LarguraBordaProperty As DependencyProperty = DependencyProperty.Register("LarguraBorda", GetType(Double), GetType(JaltaRioButton))
    Public Property LarguraBorda As Double
        Get
            Return CType(GetValue(LarguraBordaProperty), Double)
        End Get
        Set(value As Double)
            SetValue(LarguraBordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Classe_TextoProperty As DependencyProperty = DependencyProperty.Register("Classe_Texto", GetType(String), GetType(JaltaRioButton))
    Public Property Classe_Texto As String
        Get
            Return CType(GetValue(Classe_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Classe_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Classe_IconeProperty As DependencyProperty = DependencyProperty.Register("Classe_Icone", GetType(String), GetType(JaltaRioButton))
    Public Property Classe_Icone As String
        Get
            Return CType(GetValue(Classe_IconeProperty), String)
        End Get
        Set(value As String)
            SetValue(Classe_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Codigo_BotaoProperty As DependencyProperty = DependencyProperty.Register("Codigo_Botao", GetType(String), GetType(JaltaRioButton))
    Public Property Codigo_Botao As String
        Get
            Return CType(GetValue(Codigo_BotaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Codigo_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Custom_CornerradiusProperty As DependencyProperty = DependencyProperty.Register("Custom_Cornerradius", GetType(Integer), GetType(JaltaRioButton))
    Public Property Custom_Cornerradius As Integer
        Get
            Return CType(GetValue(Custom_CornerradiusProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Custom_CornerradiusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tool_TipMessageProperty As DependencyProperty = DependencyProperty.Register("Tool_TipMessage", GetType(String), GetType(JaltaRioButton))
    Public Property Tool_TipMessage As String
        Get
            Return CType(GetValue(Tool_TipMessageProperty), String)
        End Get
        Set(value As String)
            SetValue(Tool_TipMessageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ButtonTextProperty As DependencyProperty = DependencyProperty.Register("ButtonText", GetType(String), GetType(JaltaRioButton))
    Public Property ButtonText As String
        Get
            Return CType(GetValue(ButtonTextProperty), String)
        End Get
        Set(value As String)
            SetValue(ButtonTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TemImagemProperty As DependencyProperty = DependencyProperty.Register("TemImagem", GetType(Boolean), GetType(JaltaRioButton))
    Public Property TemImagem As Boolean
        Get
            Return CType(GetValue(TemImagemProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TemImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FraseProperty As DependencyProperty = DependencyProperty.Register("Frase", GetType(String), GetType(JaltaRioButton))
    Public Property Frase As String
        Get
            Return CType(GetValue(FraseProperty), String)
        End Get
        Set(value As String)
            SetValue(FraseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconKeyProperty As DependencyProperty = DependencyProperty.Register("IconKey", GetType(String), GetType(JaltaRioButton))
    Public Property IconKey As String
        Get
            Return CType(GetValue(IconKeyProperty), String)
        End Get
        Set(value As String)
            SetValue(IconKeyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconPositionProperty As DependencyProperty = DependencyProperty.Register("IconPosition", GetType(String), GetType(JaltaRioButton))
    Public Property IconPosition As String
        Get
            Return CType(GetValue(IconPositionProperty), String)
        End Get
        Set(value As String)
            SetValue(IconPositionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconSizeProperty As DependencyProperty = DependencyProperty.Register("IconSize", GetType(Double), GetType(JaltaRioButton))
    Public Property IconSize As Double
        Get
            Return CType(GetValue(IconSizeProperty), Double)
        End Get
        Set(value As Double)
            SetValue(IconSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register("Image", GetType(Object), GetType(JaltaRioButton))
    Public Property Image As Object
        Get
            Return GetValue(ImageProperty)
        End Get
        Set(value As Object)
            SetValue(ImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Bind_EnabledProperty As DependencyProperty = DependencyProperty.Register("Bind_Enabled", GetType(Object), GetType(JaltaRioButton))
    Public Property Bind_Enabled As Object
        Get
            Return GetValue(Bind_EnabledProperty)
        End Get
        Set(value As Object)
            SetValue(Bind_EnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Location_CodProperty As DependencyProperty = DependencyProperty.Register("Location_Cod", GetType(Integer), GetType(JaltaRioButton))
    Public Property Location_Cod As Integer
        Get
            Return CType(GetValue(Location_CodProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Location_CodProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Image_Property_VisibilityProperty As DependencyProperty = DependencyProperty.Register("Image_Property_Visibility", GetType(String), GetType(JaltaRioButton))
    Public Property Image_Property_Visibility As String
        Get
            Return CType(GetValue(Image_Property_VisibilityProperty), String)
        End Get
        Set(value As String)
            SetValue(Image_Property_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SourceProperty As DependencyProperty = DependencyProperty.Register("Source", GetType(String), GetType(JaltaRioButton))
    Public Property Source As String
        Get
            Return CType(GetValue(SourceProperty), String)
        End Get
        Set(value As String)
            SetValue(SourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextBlock_Property_VisibilityProperty As DependencyProperty = DependencyProperty.Register("TextBlock_Property_Visibility", GetType(String), GetType(JaltaRioButton))
    Public Property TextBlock_Property_Visibility As String
        Get
            Return CType(GetValue(TextBlock_Property_VisibilityProperty), String)
        End Get
        Set(value As String)
            SetValue(TextBlock_Property_VisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_LeituraProperty As DependencyProperty = DependencyProperty.Register("Padrao_Leitura", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Padrao_Leitura As Boolean
        Get
            Return CType(GetValue(Padrao_LeituraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Padrao_LeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_BotaoProperty As DependencyProperty = DependencyProperty.Register("Estilo_Botao", GetType(String), GetType(JaltaRioButton))
    Public Property Estilo_Botao As String
        Get
            Return CType(GetValue(Estilo_BotaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Estilo_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Image_SourceProperty As DependencyProperty = DependencyProperty.Register("Image_Source", GetType(String), GetType(JaltaRioButton))
    Public Property Image_Source As String
        Get
            Return CType(GetValue(Image_SourceProperty), String)
        End Get
        Set(value As String)
            SetValue(Image_SourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostrarProperty As DependencyProperty = DependencyProperty.Register("Mostrar", GetType(String), GetType(JaltaRioButton))
    Public Property Mostrar As String
        Get
            Return CType(GetValue(MostrarProperty), String)
        End Get
        Set(value As String)
            SetValue(MostrarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsCancelButtonProperty As DependencyProperty = DependencyProperty.Register("IsCancelButton", GetType(Boolean), GetType(JaltaRioButton))
    Public Property IsCancelButton As Boolean
        Get
            Return CType(GetValue(IsCancelButtonProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsCancelButtonProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ClasseProperty As DependencyProperty = DependencyProperty.Register("Classe", GetType(String), GetType(JaltaRioButton))
    Public Property Classe As String
        Get
            Return CType(GetValue(ClasseProperty), String)
        End Get
        Set(value As String)
            SetValue(ClasseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BackGround_ColorProperty As DependencyProperty = DependencyProperty.Register("BackGround_Color", GetType(String), GetType(JaltaRioButton))
    Public Property BackGround_Color As String
        Get
            Return CType(GetValue(BackGround_ColorProperty), String)
        End Get
        Set(value As String)
            SetValue(BackGround_ColorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BackGround_MouseOverProperty As DependencyProperty = DependencyProperty.Register("BackGround_MouseOver", GetType(String), GetType(JaltaRioButton))
    Public Property BackGround_MouseOver As String
        Get
            Return CType(GetValue(BackGround_MouseOverProperty), String)
        End Get
        Set(value As String)
            SetValue(BackGround_MouseOverProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Border_ColorProperty As DependencyProperty = DependencyProperty.Register("Border_Color", GetType(String), GetType(JaltaRioButton))
    Public Property Border_Color As String
        Get
            Return CType(GetValue(Border_ColorProperty), String)
        End Get
        Set(value As String)
            SetValue(Border_ColorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Content_ColorProperty As DependencyProperty = DependencyProperty.Register("Content_Color", GetType(String), GetType(JaltaRioButton))
    Public Property Content_Color As String
        Get
            Return CType(GetValue(Content_ColorProperty), String)
        End Get
        Set(value As String)
            SetValue(Content_ColorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconSourceProperty As DependencyProperty = DependencyProperty.Register("IconSource", GetType(Object), GetType(JaltaRioButton))
    Public Property IconSource As Object
        Get
            Return GetValue(IconSourceProperty)
        End Get
        Set(value As Object)
            SetValue(IconSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Controle_IDProperty As DependencyProperty = DependencyProperty.Register("Controle_ID", GetType(String), GetType(JaltaRioButton))
    Public Property Controle_ID As String
        Get
            Return CType(GetValue(Controle_IDProperty), String)
        End Get
        Set(value As String)
            SetValue(Controle_IDProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(JaltaRioButton))
    Public Property Caption As String
        Get
            Return CType(GetValue(CaptionProperty), String)
        End Get
        Set(value As String)
            SetValue(CaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Fonte_Tamanho", GetType(Double), GetType(JaltaRioButton))
    Public Property Fonte_Tamanho As Double
        Get
            Return CType(GetValue(Fonte_TamanhoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Fonte_TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ordem_XProperty As DependencyProperty = DependencyProperty.Register("Ordem_X", GetType(Integer), GetType(JaltaRioButton))
    Public Property Ordem_X As Integer
        Get
            Return CType(GetValue(Ordem_XProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Ordem_XProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ordem_YProperty As DependencyProperty = DependencyProperty.Register("Ordem_Y", GetType(Integer), GetType(JaltaRioButton))
    Public Property Ordem_Y As Integer
        Get
            Return CType(GetValue(Ordem_YProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Ordem_YProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_BotaoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Botao", GetType(String), GetType(JaltaRioButton))
    Public Property Tipo_Botao As String
        Get
            Return CType(GetValue(Tipo_BotaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Tradutor_ChaveProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Tradutor_Chave", GetType(String), GetType(JaltaRioButton))
    Public Property JaltaRio_Tradutor_Chave As String
        Get
            Return CType(GetValue(JaltaRio_Tradutor_ChaveProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRio_Tradutor_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTela_Acoplada_Retorno_PreviousProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTela_Acoplada_Retorno_Previous", GetType(String), GetType(JaltaRioButton))
    Public Property JaltaRioTela_Acoplada_Retorno_Previous As String
        Get
            Return CType(GetValue(JaltaRioTela_Acoplada_Retorno_PreviousProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTela_Acoplada_Retorno_PreviousProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemHorizontalAlignmentProperty As DependencyProperty = DependencyProperty.Register("ImagemHorizontalAlignment", GetType(String), GetType(JaltaRioButton))
    Public Property ImagemHorizontalAlignment As String
        Get
            Return CType(GetValue(ImagemHorizontalAlignmentProperty), String)
        End Get
        Set(value As String)
            SetValue(ImagemHorizontalAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ComandoProperty As DependencyProperty = DependencyProperty.Register("Comando", GetType(Object), GetType(JaltaRioButton))
    Public Property Comando As Object
        Get
            Return GetValue(ComandoProperty)
        End Get
        Set(value As Object)
            SetValue(ComandoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_BotaoProperty As DependencyProperty = DependencyProperty.Register("Titulo_Botao", GetType(String), GetType(JaltaRioButton))
    Public Property Titulo_Botao As String
        Get
            Return CType(GetValue(Titulo_BotaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Titulo_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_PrimariaProperty As DependencyProperty = DependencyProperty.Register("Cor_Primaria", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Primaria As Object
        Get
            Return GetValue(Cor_PrimariaProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_PrimariaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsEnabledButtonProperty As DependencyProperty = DependencyProperty.Register("IsEnabledButton", GetType(Boolean), GetType(JaltaRioButton))
    Public Property IsEnabledButton As Boolean
        Get
            Return CType(GetValue(IsEnabledButtonProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsEnabledButtonProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_Botao_PrincipalProperty As DependencyProperty = DependencyProperty.Register("Tipo_Botao_Principal", GetType(String), GetType(JaltaRioButton))
    Public Property Tipo_Botao_Principal As String
        Get
            Return CType(GetValue(Tipo_Botao_PrincipalProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_Botao_PrincipalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PadrãoProperty As DependencyProperty = DependencyProperty.Register("Padrão", GetType(Object), GetType(JaltaRioButton))
    Public Property Padrão As Object
        Get
            Return GetValue(PadrãoProperty)
        End Get
        Set(value As Object)
            SetValue(PadrãoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AdicionaLarguraTextoProperty As DependencyProperty = DependencyProperty.Register("AdicionaLarguraTexto", GetType(Object), GetType(JaltaRioButton))
    Public Property AdicionaLarguraTexto As Object
        Get
            Return GetValue(AdicionaLarguraTextoProperty)
        End Get
        Set(value As Object)
            SetValue(AdicionaLarguraTextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Elemento_1Property As DependencyProperty = DependencyProperty.Register("Elemento_1", GetType(Object), GetType(JaltaRioButton))
    Public Property Elemento_1 As Object
        Get
            Return GetValue(Elemento_1Property)
        End Get
        Set(value As Object)
            SetValue(Elemento_1Property, value)
        End Set
    End Property

    Public Shared ReadOnly ButtonBase_IsPressedProperty As DependencyProperty = DependencyProperty.Register("ButtonBase_IsPressed", GetType(Object), GetType(JaltaRioButton))
    Public Property ButtonBase_IsPressed As Object
        Get
            Return GetValue(ButtonBase_IsPressedProperty)
        End Get
        Set(value As Object)
            SetValue(ButtonBase_IsPressedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ButtonBase_IsDefaultedProperty As DependencyProperty = DependencyProperty.Register("ButtonBase_IsDefaulted", GetType(Object), GetType(JaltaRioButton))
    Public Property ButtonBase_IsDefaulted As Object
        Get
            Return GetValue(ButtonBase_IsDefaultedProperty)
        End Get
        Set(value As Object)
            SetValue(ButtonBase_IsDefaultedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ButtonBase_IsCancelProperty As DependencyProperty = DependencyProperty.Register("ButtonBase_IsCancel", GetType(Boolean), GetType(JaltaRioButton))
    Public Property ButtonBase_IsCancel As Boolean
        Get
            Return CType(GetValue(ButtonBase_IsCancelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ButtonBase_IsCancelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_ButtonBaseProperty As DependencyProperty = DependencyProperty.Register("Nome_ButtonBase", GetType(Object), GetType(JaltaRioButton))
    Public Property Nome_ButtonBase As Object
        Get
            Return GetValue(Nome_ButtonBaseProperty)
        End Get
        Set(value As Object)
            SetValue(Nome_ButtonBaseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_IgnoraAtalhoProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_IgnoraAtalho", GetType(Object), GetType(JaltaRioButton))
    Public Property JaltaRio_IgnoraAtalho As Object
        Get
            Return GetValue(JaltaRio_IgnoraAtalhoProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRio_IgnoraAtalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Path_GridVisivelProperty As DependencyProperty = DependencyProperty.Register("Path_GridVisivel", GetType(Object), GetType(JaltaRioButton))
    Public Property Path_GridVisivel As Object
        Get
            Return GetValue(Path_GridVisivelProperty)
        End Get
        Set(value As Object)
            SetValue(Path_GridVisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Limite_DataProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Limite_Data", GetType(Object), GetType(JaltaRioButton))
    Public Property JaltaRio_Limite_Data As Object
        Get
            Return GetValue(JaltaRio_Limite_DataProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRio_Limite_DataProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoVisivelProperty As DependencyProperty = DependencyProperty.Register("TextoVisivel", GetType(Object), GetType(JaltaRioButton))
    Public Property TextoVisivel As Object
        Get
            Return GetValue(TextoVisivelProperty)
        End Get
        Set(value As Object)
            SetValue(TextoVisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cabecalho_StaticProperty As DependencyProperty = DependencyProperty.Register("Cabecalho_Static", GetType(String), GetType(JaltaRioButton))
    Public Property Cabecalho_Static As String
        Get
            Return CType(GetValue(Cabecalho_StaticProperty), String)
        End Get
        Set(value As String)
            SetValue(Cabecalho_StaticProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Proximo_ControleProperty As DependencyProperty = DependencyProperty.Register("Foco_Proximo_Controle", GetType(Object), GetType(JaltaRioButton))
    Public Property Foco_Proximo_Controle As Object
        Get
            Return GetValue(Foco_Proximo_ControleProperty)
        End Get
        Set(value As Object)
            SetValue(Foco_Proximo_ControleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Controle_AnteriorProperty As DependencyProperty = DependencyProperty.Register("Foco_Controle_Anterior", GetType(Object), GetType(JaltaRioButton))
    Public Property Foco_Controle_Anterior As Object
        Get
            Return GetValue(Foco_Controle_AnteriorProperty)
        End Get
        Set(value As Object)
            SetValue(Foco_Controle_AnteriorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(JaltaRioButton))
    Public Property Label As String
        Get
            Return CType(GetValue(LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly KeyModifiersProperty As DependencyProperty = DependencyProperty.Register("KeyModifiers", GetType(String), GetType(JaltaRioButton))
    Public Property KeyModifiers As String
        Get
            Return CType(GetValue(KeyModifiersProperty), String)
        End Get
        Set(value As String)
            SetValue(KeyModifiersProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AcaoProperty As DependencyProperty = DependencyProperty.Register("Acao", GetType(String), GetType(JaltaRioButton))
    Public Property Acao As String
        Get
            Return CType(GetValue(AcaoProperty), String)
        End Get
        Set(value As String)
            SetValue(AcaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemTamanhoProperty As DependencyProperty = DependencyProperty.Register("ImagemTamanho", GetType(Double), GetType(JaltaRioButton))
    Public Property ImagemTamanho As Double
        Get
            Return CType(GetValue(ImagemTamanhoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(ImagemTamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_TituloProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Titulo", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Mostrar_Titulo As Boolean
        Get
            Return CType(GetValue(Mostrar_TituloProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloHorizontalAlignmentProperty As DependencyProperty = DependencyProperty.Register("TituloHorizontalAlignment", GetType(String), GetType(JaltaRioButton))
    Public Property TituloHorizontalAlignment As String
        Get
            Return CType(GetValue(TituloHorizontalAlignmentProperty), String)
        End Get
        Set(value As String)
            SetValue(TituloHorizontalAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemSourceProperty As DependencyProperty = DependencyProperty.Register("ImagemSource", GetType(Object), GetType(JaltaRioButton))
    Public Property ImagemSource As Object
        Get
            Return GetValue(ImagemSourceProperty)
        End Get
        Set(value As Object)
            SetValue(ImagemSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MouseDoubleClickEnableProperty As DependencyProperty = DependencyProperty.Register("MouseDoubleClickEnable", GetType(Object), GetType(JaltaRioButton))
    Public Property MouseDoubleClickEnable As Object
        Get
            Return GetValue(MouseDoubleClickEnableProperty)
        End Get
        Set(value As Object)
            SetValue(MouseDoubleClickEnableProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_BackgroundProperty As DependencyProperty = DependencyProperty.Register("Cor_Background", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Background As Object
        Get
            Return GetValue(Cor_BackgroundProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_BackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Background_FocusProperty As DependencyProperty = DependencyProperty.Register("Cor_Background_Focus", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Background_Focus As Object
        Get
            Return GetValue(Cor_Background_FocusProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Background_FocusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Background_MouseOVerProperty As DependencyProperty = DependencyProperty.Register("Cor_Background_MouseOVer", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Background_MouseOVer As Object
        Get
            Return GetValue(Cor_Background_MouseOVerProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Background_MouseOVerProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Background_PressionadoProperty As DependencyProperty = DependencyProperty.Register("Cor_Background_Pressionado", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Background_Pressionado As Object
        Get
            Return GetValue(Cor_Background_PressionadoProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Background_PressionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Texto_BotaoProperty As DependencyProperty = DependencyProperty.Register("Cor_Texto_Botao", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Texto_Botao As Object
        Get
            Return GetValue(Cor_Texto_BotaoProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Texto_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AutoEsconderProperty As DependencyProperty = DependencyProperty.Register("AutoEsconder", GetType(Boolean), GetType(JaltaRioButton))
    Public Property AutoEsconder As Boolean
        Get
            Return CType(GetValue(AutoEsconderProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AutoEsconderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DirecaoProperty As DependencyProperty = DependencyProperty.Register("Direcao", GetType(String), GetType(JaltaRioButton))
    Public Property Direcao As String
        Get
            Return CType(GetValue(DirecaoProperty), String)
        End Get
        Set(value As String)
            SetValue(DirecaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icon_CaminhoProperty As DependencyProperty = DependencyProperty.Register("Icon_Caminho", GetType(String), GetType(JaltaRioButton))
    Public Property Icon_Caminho As String
        Get
            Return CType(GetValue(Icon_CaminhoProperty), String)
        End Get
        Set(value As String)
            SetValue(Icon_CaminhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_Tela_InfoProperty As DependencyProperty = DependencyProperty.Register("Numero_Tela_Info", GetType(Integer), GetType(JaltaRioButton))
    Public Property Numero_Tela_Info As Integer
        Get
            Return CType(GetValue(Numero_Tela_InfoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_Tela_InfoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconProperty As DependencyProperty = DependencyProperty.Register("Icon", GetType(Object), GetType(JaltaRioButton))
    Public Property Icon As Object
        Get
            Return GetValue(IconProperty)
        End Get
        Set(value As Object)
            SetValue(IconProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GruposProperty As DependencyProperty = DependencyProperty.Register("Grupos", GetType(String), GetType(JaltaRioButton))
    Public Property Grupos As String
        Get
            Return CType(GetValue(GruposProperty), String)
        End Get
        Set(value As String)
            SetValue(GruposProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tecla_AtalhoProperty As DependencyProperty = DependencyProperty.Register("Tecla_Atalho", GetType(String), GetType(JaltaRioButton))
    Public Property Tecla_Atalho As String
        Get
            Return CType(GetValue(Tecla_AtalhoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tecla_AtalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PulsarTeclasProperty As DependencyProperty = DependencyProperty.Register("PulsarTeclas", GetType(Object), GetType(JaltaRioButton))
    Public Property PulsarTeclas As Object
        Get
            Return GetValue(PulsarTeclasProperty)
        End Get
        Set(value As Object)
            SetValue(PulsarTeclasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PadraoProperty As DependencyProperty = DependencyProperty.Register("Padrao", GetType(String), GetType(JaltaRioButton))
    Public Property Padrao As String
        Get
            Return CType(GetValue(PadraoProperty), String)
        End Get
        Set(value As String)
            SetValue(PadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AlturaProperty As DependencyProperty = DependencyProperty.Register("Altura", GetType(Double), GetType(JaltaRioButton))
    Public Property Altura As Double
        Get
            Return CType(GetValue(AlturaProperty), Double)
        End Get
        Set(value As Double)
            SetValue(AlturaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LarguraProperty As DependencyProperty = DependencyProperty.Register("Largura", GetType(Double), GetType(JaltaRioButton))
    Public Property Largura As Double
        Get
            Return CType(GetValue(LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Fonte_InferiorProperty As DependencyProperty = DependencyProperty.Register("Cor_Fonte_Inferior", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Fonte_Inferior As Object
        Get
            Return GetValue(Cor_Fonte_InferiorProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Fonte_InferiorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Normal_FonteProperty As DependencyProperty = DependencyProperty.Register("Cor_Normal_Fonte", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Normal_Fonte As Object
        Get
            Return GetValue(Cor_Normal_FonteProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Normal_FonteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Fonte_SuperiorProperty As DependencyProperty = DependencyProperty.Register("Cor_Fonte_Superior", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Fonte_Superior As Object
        Get
            Return GetValue(Cor_Fonte_SuperiorProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Fonte_SuperiorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NegritoProperty As DependencyProperty = DependencyProperty.Register("Negrito", GetType(String), GetType(JaltaRioButton))
    Public Property Negrito As String
        Get
            Return CType(GetValue(NegritoProperty), String)
        End Get
        Set(value As String)
            SetValue(NegritoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Imagem_IconeProperty As DependencyProperty = DependencyProperty.Register("Imagem_Icone", GetType(Object), GetType(JaltaRioButton))
    Public Property Imagem_Icone As Object
        Get
            Return GetValue(Imagem_IconeProperty)
        End Get
        Set(value As Object)
            SetValue(Imagem_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_Nome_OrigemProperty As DependencyProperty = DependencyProperty.Register("Tela_Nome_Origem", GetType(String), GetType(JaltaRioButton))
    Public Property Tela_Nome_Origem As String
        Get
            Return CType(GetValue(Tela_Nome_OrigemProperty), String)
        End Get
        Set(value As String)
            SetValue(Tela_Nome_OrigemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tela_Motivo_AcaoProperty As DependencyProperty = DependencyProperty.Register("Tela_Motivo_Acao", GetType(String), GetType(JaltaRioButton))
    Public Property Tela_Motivo_Acao As String
        Get
            Return CType(GetValue(Tela_Motivo_AcaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tela_Motivo_AcaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Palavra_Orientacao_TooltipProperty As DependencyProperty = DependencyProperty.Register("Palavra_Orientacao_Tooltip", GetType(String), GetType(JaltaRioButton))
    Public Property Palavra_Orientacao_Tooltip As String
        Get
            Return CType(GetValue(Palavra_Orientacao_TooltipProperty), String)
        End Get
        Set(value As String)
            SetValue(Palavra_Orientacao_TooltipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_FocoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Foco", GetType(String), GetType(JaltaRioButton))
    Public Property Tipo_Foco As String
        Get
            Return CType(GetValue(Tipo_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PrincipalmenteAcaoProperty As DependencyProperty = DependencyProperty.Register("PrincipalmenteAcao", GetType(String), GetType(JaltaRioButton))
    Public Property PrincipalmenteAcao As String
        Get
            Return CType(GetValue(PrincipalmenteAcaoProperty), String)
        End Get
        Set(value As String)
            SetValue(PrincipalmenteAcaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VersaoShopProperty As DependencyProperty = DependencyProperty.Register("VersaoShop", GetType(Object), GetType(JaltaRioButton))
    Public Property VersaoShop As Object
        Get
            Return GetValue(VersaoShopProperty)
        End Get
        Set(value As Object)
            SetValue(VersaoShopProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Principalmente_ExibirTextPressionarFuncaoProperty As DependencyProperty = DependencyProperty.Register("Principalmente_ExibirTextPressionarFuncao", GetType(String), GetType(JaltaRioButton))
    Public Property Principalmente_ExibirTextPressionarFuncao As String
        Get
            Return CType(GetValue(Principalmente_ExibirTextPressionarFuncaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Principalmente_ExibirTextPressionarFuncaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly B_IconeProperty As DependencyProperty = DependencyProperty.Register("B_Icone", GetType(Object), GetType(JaltaRioButton))
    Public Property B_Icone As Object
        Get
            Return GetValue(B_IconeProperty)
        End Get
        Set(value As Object)
            SetValue(B_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly B_CorProperty As DependencyProperty = DependencyProperty.Register("B_Cor", GetType(Object), GetType(JaltaRioButton))
    Public Property B_Cor As Object
        Get
            Return GetValue(B_CorProperty)
        End Get
        Set(value As Object)
            SetValue(B_CorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HerdaAlinhamentoProperty As DependencyProperty = DependencyProperty.Register("HerdaAlinhamento", GetType(Boolean), GetType(JaltaRioButton))
    Public Property HerdaAlinhamento As Boolean
        Get
            Return CType(GetValue(HerdaAlinhamentoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HerdaAlinhamentoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SomenteLeituraProperty As DependencyProperty = DependencyProperty.Register("SomenteLeitura", GetType(Object), GetType(JaltaRioButton))
    Public Property SomenteLeitura As Object
        Get
            Return GetValue(SomenteLeituraProperty)
        End Get
        Set(value As Object)
            SetValue(SomenteLeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTela_Acoplada_Retorno_NextProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTela_Acoplada_Retorno_Next", GetType(String), GetType(JaltaRioButton))
    Public Property JaltaRioTela_Acoplada_Retorno_Next As String
        Get
            Return CType(GetValue(JaltaRioTela_Acoplada_Retorno_NextProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTela_Acoplada_Retorno_NextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly KindProperty As DependencyProperty = DependencyProperty.Register("Kind", GetType(String), GetType(JaltaRioButton))
    Public Property Kind As String
        Get
            Return CType(GetValue(KindProperty), String)
        End Get
        Set(value As String)
            SetValue(KindProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TypeProperty As DependencyProperty = DependencyProperty.Register("Type", GetType(String), GetType(JaltaRioButton))
    Public Property [Type] As String
        Get
            Return CType(GetValue(TypeProperty), String)
        End Get
        Set(value As String)
            SetValue(TypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Eh_PadraoProperty As DependencyProperty = DependencyProperty.Register("Eh_Padrao", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Eh_Padrao As Boolean
        Get
            Return CType(GetValue(Eh_PadraoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Eh_PadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Image_PathProperty As DependencyProperty = DependencyProperty.Register("Image_Path", GetType(String), GetType(JaltaRioButton))
    Public Property Image_Path As String
        Get
            Return CType(GetValue(Image_PathProperty), String)
        End Get
        Set(value As String)
            SetValue(Image_PathProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EstiloBaseProperty As DependencyProperty = DependencyProperty.Register("EstiloBase", GetType(Object), GetType(JaltaRioButton))
    Public Property EstiloBase As Object
        Get
            Return GetValue(EstiloBaseProperty)
        End Get
        Set(value As Object)
            SetValue(EstiloBaseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_LetrasProperty As DependencyProperty = DependencyProperty.Register("Cor_Letras", GetType(String), GetType(JaltaRioButton))
    Public Property Cor_Letras As String
        Get
            Return CType(GetValue(Cor_LetrasProperty), String)
        End Get
        Set(value As String)
            SetValue(Cor_LetrasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TypeButtonProperty As DependencyProperty = DependencyProperty.Register("TypeButton", GetType(String), GetType(JaltaRioButton))
    Public Property TypeButton As String
        Get
            Return CType(GetValue(TypeButtonProperty), String)
        End Get
        Set(value As String)
            SetValue(TypeButtonProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_GeralProperty As DependencyProperty = DependencyProperty.Register("Texto_Geral", GetType(String), GetType(JaltaRioButton))
    Public Property Texto_Geral As String
        Get
            Return CType(GetValue(Texto_GeralProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_GeralProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NegritoTextoProperty As DependencyProperty = DependencyProperty.Register("NegritoTexto", GetType(String), GetType(JaltaRioButton))
    Public Property NegritoTexto As String
        Get
            Return CType(GetValue(NegritoTextoProperty), String)
        End Get
        Set(value As String)
            SetValue(NegritoTextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagePositionProperty As DependencyProperty = DependencyProperty.Register("ImagePosition", GetType(String), GetType(JaltaRioButton))
    Public Property ImagePosition As String
        Get
            Return CType(GetValue(ImagePositionProperty), String)
        End Get
        Set(value As String)
            SetValue(ImagePositionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoAcaoProperty As DependencyProperty = DependencyProperty.Register("TipoAcao", GetType(String), GetType(JaltaRioButton))
    Public Property TipoAcao As String
        Get
            Return CType(GetValue(TipoAcaoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoAcaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SequenciaProperty As DependencyProperty = DependencyProperty.Register("Sequencia", GetType(Integer), GetType(JaltaRioButton))
    Public Property Sequencia As Integer
        Get
            Return CType(GetValue(SequenciaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(SequenciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipHelpProperty As DependencyProperty = DependencyProperty.Register("ToolTipHelp", GetType(String), GetType(JaltaRioButton))
    Public Property ToolTipHelp As String
        Get
            Return CType(GetValue(ToolTipHelpProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipHelpProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SeguradoProperty As DependencyProperty = DependencyProperty.Register("Segurado", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Segurado As Boolean
        Get
            Return CType(GetValue(SeguradoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SeguradoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HotImageProperty As DependencyProperty = DependencyProperty.Register("HotImage", GetType(String), GetType(JaltaRioButton))
    Public Property HotImage As String
        Get
            Return CType(GetValue(HotImageProperty), String)
        End Get
        Set(value As String)
            SetValue(HotImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LooksDisabledProperty As DependencyProperty = DependencyProperty.Register("LooksDisabled", GetType(Boolean), GetType(JaltaRioButton))
    Public Property LooksDisabled As Boolean
        Get
            Return CType(GetValue(LooksDisabledProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(LooksDisabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NormalImageProperty As DependencyProperty = DependencyProperty.Register("NormalImage", GetType(String), GetType(JaltaRioButton))
    Public Property NormalImage As String
        Get
            Return CType(GetValue(NormalImageProperty), String)
        End Get
        Set(value As String)
            SetValue(NormalImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PressedImageProperty As DependencyProperty = DependencyProperty.Register("PressedImage", GetType(String), GetType(JaltaRioButton))
    Public Property PressedImage As String
        Get
            Return CType(GetValue(PressedImageProperty), String)
        End Get
        Set(value As String)
            SetValue(PressedImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TeclaAtalhoProperty As DependencyProperty = DependencyProperty.Register("TeclaAtalho", GetType(String), GetType(JaltaRioButton))
    Public Property TeclaAtalho As String
        Get
            Return CType(GetValue(TeclaAtalhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TeclaAtalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PositivoProperty As DependencyProperty = DependencyProperty.Register("Positivo", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Positivo As Boolean
        Get
            Return CType(GetValue(PositivoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PositivoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TemporarioProperty As DependencyProperty = DependencyProperty.Register("Temporario", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Temporario As Boolean
        Get
            Return CType(GetValue(TemporarioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TemporarioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MarginLabelProperty As DependencyProperty = DependencyProperty.Register("MarginLabel", GetType(String), GetType(JaltaRioButton))
    Public Property MarginLabel As String
        Get
            Return CType(GetValue(MarginLabelProperty), String)
        End Get
        Set(value As String)
            SetValue(MarginLabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_IconeProperty As DependencyProperty = DependencyProperty.Register("Tipo_Icone", GetType(String), GetType(JaltaRioButton))
    Public Property Tipo_Icone As String
        Get
            Return CType(GetValue(Tipo_IconeProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_TituloProperty As DependencyProperty = DependencyProperty.Register("Text_Titulo", GetType(String), GetType(JaltaRioButton))
    Public Property Text_Titulo As String
        Get
            Return CType(GetValue(Text_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_ItensProperty As DependencyProperty = DependencyProperty.Register("Icone_Itens", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Icone_Itens As Boolean
        Get
            Return CType(GetValue(Icone_ItensProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Icone_ItensProperty, value)
        End Set
    End Property

    Public Shared ReadOnly S9_AcessoProperty As DependencyProperty = DependencyProperty.Register("S9_Acesso", GetType(String), GetType(JaltaRioButton))
    Public Property S9_Acesso As String
        Get
            Return CType(GetValue(S9_AcessoProperty), String)
        End Get
        Set(value As String)
            SetValue(S9_AcessoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Focus_Suave_Se_IsCancelProperty As DependencyProperty = DependencyProperty.Register("Focus_Suave_Se_IsCancel", GetType(Boolean), GetType(JaltaRioButton))
    Public Property Focus_Suave_Se_IsCancel As Boolean
        Get
            Return CType(GetValue(Focus_Suave_Se_IsCancelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Focus_Suave_Se_IsCancelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CausesValidationProperty As DependencyProperty = DependencyProperty.Register("CausesValidation", GetType(Boolean), GetType(JaltaRioButton))
    Public Property CausesValidation As Boolean
        Get
            Return CType(GetValue(CausesValidationProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CausesValidationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Height_TituloProperty As DependencyProperty = DependencyProperty.Register("Height_Titulo", GetType(Double), GetType(JaltaRioButton))
    Public Property Height_Titulo As Double
        Get
            Return CType(GetValue(Height_TituloProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Height_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AcceptsReturnProperty As DependencyProperty = DependencyProperty.Register("AcceptsReturn", GetType(Boolean), GetType(JaltaRioButton))
    Public Property AcceptsReturn As Boolean
        Get
            Return CType(GetValue(AcceptsReturnProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AcceptsReturnProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorProperty As DependencyProperty = DependencyProperty.Register("Cor", GetType(String), GetType(JaltaRioButton))
    Public Property Cor As String
        Get
            Return CType(GetValue(CorProperty), String)
        End Get
        Set(value As String)
            SetValue(CorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NomeProperty As DependencyProperty = DependencyProperty.Register("Nome", GetType(String), GetType(JaltaRioButton))
    Public Property Nome As String
        Get
            Return CType(GetValue(NomeProperty), String)
        End Get
        Set(value As String)
            SetValue(NomeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ForcarAutoToolTipProperty As DependencyProperty = DependencyProperty.Register("ForcarAutoToolTip", GetType(Boolean), GetType(JaltaRioButton))
    Public Property ForcarAutoToolTip As Boolean
        Get
            Return CType(GetValue(ForcarAutoToolTipProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ForcarAutoToolTipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Border_RadiusProperty As DependencyProperty = DependencyProperty.Register("Border_Radius", GetType(Object), GetType(JaltaRioButton))
    Public Property Border_Radius As Object
        Get
            Return GetValue(Border_RadiusProperty)
        End Get
        Set(value As Object)
            SetValue(Border_RadiusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_HoverProperty As DependencyProperty = DependencyProperty.Register("Cor_Hover", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Hover As Object
        Get
            Return GetValue(Cor_HoverProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_HoverProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Posterior_HoverProperty As DependencyProperty = DependencyProperty.Register("Cor_Posterior_Hover", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Posterior_Hover As Object
        Get
            Return GetValue(Cor_Posterior_HoverProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Posterior_HoverProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Borda_HoverProperty As DependencyProperty = DependencyProperty.Register("Cor_Borda_Hover", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Borda_Hover As Object
        Get
            Return GetValue(Cor_Borda_HoverProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Borda_HoverProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_PressProperty As DependencyProperty = DependencyProperty.Register("Cor_Press", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Press As Object
        Get
            Return GetValue(Cor_PressProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_PressProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Posterior_PressProperty As DependencyProperty = DependencyProperty.Register("Cor_Posterior_Press", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Posterior_Press As Object
        Get
            Return GetValue(Cor_Posterior_PressProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Posterior_PressProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Borda_PressProperty As DependencyProperty = DependencyProperty.Register("Cor_Borda_Press", GetType(Object), GetType(JaltaRioButton))
    Public Property Cor_Borda_Press As Object
        Get
            Return GetValue(Cor_Borda_PressProperty)
        End Get
        Set(value As Object)
            SetValue(Cor_Borda_PressProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StylesProperty As DependencyProperty = DependencyProperty.Register("Styles", GetType(Object), GetType(JaltaRioButton))
    Public Property Styles As Object
        Get
            Return GetValue(StylesProperty)
        End Get
        Set(value As Object)
            SetValue(StylesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icone_GrandeProperty As DependencyProperty = DependencyProperty.Register("Icone_Grande", GetType(Object), GetType(JaltaRioButton))
    Public Property Icone_Grande As Object
        Get
            Return GetValue(Icone_GrandeProperty)
        End Get
        Set(value As Object)
            SetValue(Icone_GrandeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MenuProperty As DependencyProperty = DependencyProperty.Register("Menu", GetType(Object), GetType(JaltaRioButton))
    Public Property Menu As Object
        Get
            Return GetValue(MenuProperty)
        End Get
        Set(value As Object)
            SetValue(MenuProperty, value)
        End Set
    End Property
    #End Region

End Class

Public Class JaltaRioDatePicker
    Inherits DatePicker

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Permitir_Busca_AutomaticaProperty As DependencyProperty = DependencyProperty.Register("Permitir_Busca_Automatica", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Permitir_Busca_Automatica As Boolean
        Get
            Return CType(GetValue(Permitir_Busca_AutomaticaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Permitir_Busca_AutomaticaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Orientacao_Mensagem_De_AjudaProperty As DependencyProperty = DependencyProperty.Register("Orientacao_Mensagem_De_Ajuda", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Orientacao_Mensagem_De_Ajuda As String
        Get
            Return CType(GetValue(Orientacao_Mensagem_De_AjudaProperty), String)
        End Get
        Set(value As String)
            SetValue(Orientacao_Mensagem_De_AjudaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Titulo As String
        Get
            Return CType(GetValue(TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Data_Init_DateProperty As DependencyProperty = DependencyProperty.Register("Data_Init_Date", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Data_Init_Date As Object
        Get
            Return CType(GetValue(Data_Init_DateProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Data_Init_DateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Data_Final_DateProperty As DependencyProperty = DependencyProperty.Register("Data_Final_Date", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Data_Final_Date As Object
        Get
            Return CType(GetValue(Data_Final_DateProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Data_Final_DateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Data_SelecionadaProperty As DependencyProperty = DependencyProperty.Register("Data_Selecionada", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Data_Selecionada As Object
        Get
            Return CType(GetValue(Data_SelecionadaProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Data_SelecionadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mascara_EntradaProperty As DependencyProperty = DependencyProperty.Register("Mascara_Entrada", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Mascara_Entrada As String
        Get
            Return CType(GetValue(Mascara_EntradaProperty), String)
        End Get
        Set(value As String)
            SetValue(Mascara_EntradaProperty, value)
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

    Public Shared ReadOnly Alinhamento_VerticalProperty As DependencyProperty = DependencyProperty.Register("Alinhamento_Vertical", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Alinhamento_Vertical As String
        Get
            Return CType(GetValue(Alinhamento_VerticalProperty), String)
        End Get
        Set(value As String)
            SetValue(Alinhamento_VerticalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaskProperty As DependencyProperty = DependencyProperty.Register("Mask", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Mask As String
        Get
            Return CType(GetValue(MaskProperty), String)
        End Get
        Set(value As String)
            SetValue(MaskProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataSelecionadaPropertyProperty As DependencyProperty = DependencyProperty.Register("DataSelecionadaProperty", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property DataSelecionadaProperty As Object
        Get
            Return CType(GetValue(DataSelecionadaPropertyProperty), Object)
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

    Public Shared ReadOnly TipoProperty As DependencyProperty = DependencyProperty.Register("Tipo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tipo As String
        Get
            Return CType(GetValue(TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Cabecalho", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Cabecalho As String
        Get
            Return CType(GetValue(CabecalhoProperty), String)
        End Get
        Set(value As String)
            SetValue(CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FonteTamMenorProperty As DependencyProperty = DependencyProperty.Register("FonteTamMenor", GetType(String), GetType(JaltaRioDatePicker))
    Public Property FonteTamMenor As String
        Get
            Return CType(GetValue(FonteTamMenorProperty), String)
        End Get
        Set(value As String)
            SetValue(FonteTamMenorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorTituloProperty As DependencyProperty = DependencyProperty.Register("CorTitulo", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property CorTitulo As Object
        Get
            Return CType(GetValue(CorTituloProperty), Object)
        End Get
        Set(value As Object)
            SetValue(CorTituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Caption As String
        Get
            Return CType(GetValue(CaptionProperty), String)
        End Get
        Set(value As String)
            SetValue(CaptionProperty, value)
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

    Public Shared ReadOnly ValorProperty As DependencyProperty = DependencyProperty.Register("Valor", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Valor As Object
        Get
            Return CType(GetValue(ValorProperty), Object)
        End Get
        Set(value As Object)
            SetValue(ValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Somente_LeituraProperty As DependencyProperty = DependencyProperty.Register("Somente_Leitura", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Somente_Leitura As Boolean
        Get
            Return CType(GetValue(Somente_LeituraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Somente_LeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_Marca_DaguaProperty As DependencyProperty = DependencyProperty.Register("Texto_Marca_Dagua", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Texto_Marca_Dagua As String
        Get
            Return CType(GetValue(Texto_Marca_DaguaProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_Marca_DaguaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Data As Object
        Get
            Return CType(GetValue(DataProperty), Object)
        End Get
        Set(value As Object)
            SetValue(DataProperty, value)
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
            Return CType(GetValue(Minimum_DateProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Minimum_DateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Maximum_DateProperty As DependencyProperty = DependencyProperty.Register("Maximum_Date", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Maximum_Date As Object
        Get
            Return CType(GetValue(Maximum_DateProperty), Object)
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

    Public Shared ReadOnly CategoriaProperty As DependencyProperty = DependencyProperty.Register("Categoria", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Categoria As String
        Get
            Return CType(GetValue(CategoriaProperty), String)
        End Get
        Set(value As String)
            SetValue(CategoriaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ST_TituloProperty As DependencyProperty = DependencyProperty.Register("ST_Titulo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property ST_Titulo As String
        Get
            Return CType(GetValue(ST_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(ST_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MascaraProperty As DependencyProperty = DependencyProperty.Register("Mascara", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Mascara As Object
        Get
            Return CType(GetValue(MascaraProperty), Object)
        End Get
        Set(value As Object)
            SetValue(MascaraProperty, value)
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

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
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

    Public Shared ReadOnly Campo_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Campo_Obrigatorio", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Campo_Obrigatorio As Boolean
        Get
            Return CType(GetValue(Campo_ObrigatorioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Campo_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alerta_IconeProperty As DependencyProperty = DependencyProperty.Register("Alerta_Icone", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Alerta_Icone As String
        Get
            Return CType(GetValue(Alerta_IconeProperty), String)
        End Get
        Set(value As String)
            SetValue(Alerta_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsTextoPequenoGeralProperty As DependencyProperty = DependencyProperty.Register("IsTextoPequenoGeral", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property IsTextoPequenoGeral As Boolean
        Get
            Return CType(GetValue(IsTextoPequenoGeralProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsTextoPequenoGeralProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DateBindingProperty As DependencyProperty = DependencyProperty.Register("DateBinding", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property DateBinding As Object
        Get
            Return CType(GetValue(DateBindingProperty), Object)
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

    Public Shared ReadOnly Botao_LupaProperty As DependencyProperty = DependencyProperty.Register("Botao_Lupa", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Botao_Lupa As Boolean
        Get
            Return CType(GetValue(Botao_LupaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Botao_LupaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_CampoProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Nome_Campo As String
        Get
            Return CType(GetValue(Nome_CampoProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_Auto_CompleteProperty As DependencyProperty = DependencyProperty.Register("Texto_Auto_Complete", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Texto_Auto_Complete As Object
        Get
            Return CType(GetValue(Texto_Auto_CompleteProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Texto_Auto_CompleteProperty, value)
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

    Public Shared ReadOnly MaxLengthProperty As DependencyProperty = DependencyProperty.Register("MaxLength", GetType(Integer), GetType(JaltaRioDatePicker))
    Public Property MaxLength As Integer
        Get
            Return CType(GetValue(MaxLengthProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MaxLengthProperty, value)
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

    Public Shared ReadOnly IdentificacaoProperty As DependencyProperty = DependencyProperty.Register("Identificacao", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Identificacao As String
        Get
            Return CType(GetValue(IdentificacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(IdentificacaoProperty, value)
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

    Public Shared ReadOnly SiglaProperty As DependencyProperty = DependencyProperty.Register("Sigla", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Sigla As String
        Get
            Return CType(GetValue(SiglaProperty), String)
        End Get
        Set(value As String)
            SetValue(SiglaProperty, value)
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

    Public Shared ReadOnly EditavelProperty As DependencyProperty = DependencyProperty.Register("Editavel", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Editavel As Object
        Get
            Return CType(GetValue(EditavelProperty), Object)
        End Get
        Set(value As Object)
            SetValue(EditavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BordasAredondadasProperty As DependencyProperty = DependencyProperty.Register("BordasAredondadas", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property BordasAredondadas As Object
        Get
            Return CType(GetValue(BordasAredondadasProperty), Object)
        End Get
        Set(value As Object)
            SetValue(BordasAredondadasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Apenas_LeituraProperty As DependencyProperty = DependencyProperty.Register("Apenas_Leitura", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Apenas_Leitura As Object
        Get
            Return CType(GetValue(Apenas_LeituraProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Apenas_LeituraProperty, value)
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
            Return CType(GetValue(JaltaRioDropDownButton_IsOpenProperty), Object)
        End Get
        Set(value As Object)
            SetValue(JaltaRioDropDownButton_IsOpenProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Limite_DataProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Limite_Data", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property JaltaRio_Limite_Data As Object
        Get
            Return CType(GetValue(JaltaRio_Limite_DataProperty), Object)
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
            Return CType(GetValue(Nome_do_SplashProperty), Object)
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
            Return CType(GetValue(TextoNuloValorMaximoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(TextoNuloValorMaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoNuloValorMinimoProperty As DependencyProperty = DependencyProperty.Register("TextoNuloValorMinimo", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property TextoNuloValorMinimo As Object
        Get
            Return CType(GetValue(TextoNuloValorMinimoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(TextoNuloValorMinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorMaximoProperty As DependencyProperty = DependencyProperty.Register("ValorMaximo", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property ValorMaximo As Object
        Get
            Return CType(GetValue(ValorMaximoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(ValorMaximoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorMinimoProperty As DependencyProperty = DependencyProperty.Register("ValorMinimo", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property ValorMinimo As Object
        Get
            Return CType(GetValue(ValorMinimoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(ValorMinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ControleVisivelProperty As DependencyProperty = DependencyProperty.Register("ControleVisivel", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property ControleVisivel As Object
        Get
            Return CType(GetValue(ControleVisivelProperty), Object)
        End Get
        Set(value As Object)
            SetValue(ControleVisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_IgnoraAtalhoProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_IgnoraAtalho", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property JaltaRio_IgnoraAtalho As Object
        Get
            Return CType(GetValue(JaltaRio_IgnoraAtalhoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(JaltaRio_IgnoraAtalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_TextoProperty As DependencyProperty = DependencyProperty.Register("Label_Texto", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Label_Texto As String
        Get
            Return CType(GetValue(Label_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Label_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Proximo_ControleProperty As DependencyProperty = DependencyProperty.Register("Foco_Proximo_Controle", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Foco_Proximo_Controle As Object
        Get
            Return CType(GetValue(Foco_Proximo_ControleProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Foco_Proximo_ControleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Controle_AnteriorProperty As DependencyProperty = DependencyProperty.Register("Foco_Controle_Anterior", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Foco_Controle_Anterior As Object
        Get
            Return CType(GetValue(Foco_Controle_AnteriorProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Foco_Controle_AnteriorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Label As String
        Get
            Return CType(GetValue(LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DateTimeProperty As DependencyProperty = DependencyProperty.Register("DateTime", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property DateTime As Object
        Get
            Return CType(GetValue(DateTimeProperty), Object)
        End Get
        Set(value As Object)
            SetValue(DateTimeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PlaceholderProperty As DependencyProperty = DependencyProperty.Register("Placeholder", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Placeholder As String
        Get
            Return CType(GetValue(PlaceholderProperty), String)
        End Get
        Set(value As String)
            SetValue(PlaceholderProperty, value)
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

    Public Shared ReadOnly ReadonlyProperty As DependencyProperty = DependencyProperty.Register("Readonly", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property [Readonly] As Boolean
        Get
            Return CType(GetValue(ReadonlyProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ReadonlyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescriptionProperty As DependencyProperty = DependencyProperty.Register("Description", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Description As String
        Get
            Return CType(GetValue(DescriptionProperty), String)
        End Get
        Set(value As String)
            SetValue(DescriptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LetraMaiusculaProperty As DependencyProperty = DependencyProperty.Register("LetraMaiuscula", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property LetraMaiuscula As Boolean
        Get
            Return CType(GetValue(LetraMaiusculaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(LetraMaiusculaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MensagemQuandoConteudoInvalidoProperty As DependencyProperty = DependencyProperty.Register("MensagemQuandoConteudoInvalido", GetType(String), GetType(JaltaRioDatePicker))
    Public Property MensagemQuandoConteudoInvalido As String
        Get
            Return CType(GetValue(MensagemQuandoConteudoInvalidoProperty), String)
        End Get
        Set(value As String)
            SetValue(MensagemQuandoConteudoInvalidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MyToolTipStyleProperty As DependencyProperty = DependencyProperty.Register("MyToolTipStyle", GetType(String), GetType(JaltaRioDatePicker))
    Public Property MyToolTipStyle As String
        Get
            Return CType(GetValue(MyToolTipStyleProperty), String)
        End Get
        Set(value As String)
            SetValue(MyToolTipStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Title As String
        Get
            Return CType(GetValue(TitleProperty), String)
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipBackgroundProperty As DependencyProperty = DependencyProperty.Register("ToolTipBackground", GetType(String), GetType(JaltaRioDatePicker))
    Public Property ToolTipBackground As String
        Get
            Return CType(GetValue(ToolTipBackgroundProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipBackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipLocationProperty As DependencyProperty = DependencyProperty.Register("ToolTipLocation", GetType(String), GetType(JaltaRioDatePicker))
    Public Property ToolTipLocation As String
        Get
            Return CType(GetValue(ToolTipLocationProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipLocationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipStyleProperty As DependencyProperty = DependencyProperty.Register("ToolTipStyle", GetType(String), GetType(JaltaRioDatePicker))
    Public Property ToolTipStyle As String
        Get
            Return CType(GetValue(ToolTipStyleProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NomeVariavelBancoProperty As DependencyProperty = DependencyProperty.Register("NomeVariavelBanco", GetType(String), GetType(JaltaRioDatePicker))
    Public Property NomeVariavelBanco As String
        Get
            Return CType(GetValue(NomeVariavelBancoProperty), String)
        End Get
        Set(value As String)
            SetValue(NomeVariavelBancoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Variavel_RetornoProperty As DependencyProperty = DependencyProperty.Register("Variavel_Retorno", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Variavel_Retorno As String
        Get
            Return CType(GetValue(Variavel_RetornoProperty), String)
        End Get
        Set(value As String)
            SetValue(Variavel_RetornoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_Tela_InfoProperty As DependencyProperty = DependencyProperty.Register("Numero_Tela_Info", GetType(Integer), GetType(JaltaRioDatePicker))
    Public Property Numero_Tela_Info As Integer
        Get
            Return CType(GetValue(Numero_Tela_InfoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_Tela_InfoProperty, value)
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

    Public Shared ReadOnly LabelTextProperty As DependencyProperty = DependencyProperty.Register("LabelText", GetType(String), GetType(JaltaRioDatePicker))
    Public Property LabelText As String
        Get
            Return CType(GetValue(LabelTextProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_Erro_ObrigatorioProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_Obrigatorio", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Mensagem_Erro_Obrigatorio As String
        Get
            Return CType(GetValue(Mensagem_Erro_ObrigatorioProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_Erro_ObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_TituloProperty As DependencyProperty = DependencyProperty.Register("Texto_Titulo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Texto_Titulo As String
        Get
            Return CType(GetValue(Texto_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Proxima_Tecla_EnterProperty As DependencyProperty = DependencyProperty.Register("Proxima_Tecla_Enter", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Proxima_Tecla_Enter As Object
        Get
            Return CType(GetValue(Proxima_Tecla_EnterProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Proxima_Tecla_EnterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_FocoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Foco", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tipo_Foco As String
        Get
            Return CType(GetValue(Tipo_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_FocoProperty, value)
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

    Public Shared ReadOnly RotuloProperty As DependencyProperty = DependencyProperty.Register("Rotulo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Rotulo As String
        Get
            Return CType(GetValue(RotuloProperty), String)
        End Get
        Set(value As String)
            SetValue(RotuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Foco_Ao_ClicarProperty As DependencyProperty = DependencyProperty.Register("Foco_Ao_Clicar", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Foco_Ao_Clicar As Boolean
        Get
            Return CType(GetValue(Foco_Ao_ClicarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Foco_Ao_ClicarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FormatoProperty As DependencyProperty = DependencyProperty.Register("Formato", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Formato As String
        Get
            Return CType(GetValue(FormatoProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_LupaProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Lupa", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Mostrar_Lupa As String
        Get
            Return CType(GetValue(Mostrar_LupaProperty), String)
        End Get
        Set(value As String)
            SetValue(Mostrar_LupaProperty, value)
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

    Public Shared ReadOnly DetalhesProperty As DependencyProperty = DependencyProperty.Register("Detalhes", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Detalhes As Object
        Get
            Return CType(GetValue(DetalhesProperty), Object)
        End Get
        Set(value As Object)
            SetValue(DetalhesProperty, value)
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

    Public Shared ReadOnly Aceita_EspacosProperty As DependencyProperty = DependencyProperty.Register("Aceita_Espacos", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Aceita_Espacos As Boolean
        Get
            Return CType(GetValue(Aceita_EspacosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Aceita_EspacosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_SalvarProperty As DependencyProperty = DependencyProperty.Register("Valor_Salvar", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Valor_Salvar As Object
        Get
            Return CType(GetValue(Valor_SalvarProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Valor_SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoCompProperty As DependencyProperty = DependencyProperty.Register("TextoComp", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property TextoComp As Object
        Get
            Return CType(GetValue(TextoCompProperty), Object)
        End Get
        Set(value As Object)
            SetValue(TextoCompProperty, value)
        End Set
    End Property

    Public Shared ReadOnly WatermarkProperty As DependencyProperty = DependencyProperty.Register("Watermark", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Watermark As String
        Get
            Return CType(GetValue(WatermarkProperty), String)
        End Get
        Set(value As String)
            SetValue(WatermarkProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Format_MateriaProperty As DependencyProperty = DependencyProperty.Register("Format_Materia", GetType(Integer), GetType(JaltaRioDatePicker))
    Public Property Format_Materia As Integer
        Get
            Return CType(GetValue(Format_MateriaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Format_MateriaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HabilitadoProperty As DependencyProperty = DependencyProperty.Register("Habilitado", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Habilitado As Object
        Get
            Return CType(GetValue(HabilitadoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(HabilitadoProperty, value)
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

    Public Shared ReadOnly DataObjectProperty As DependencyProperty = DependencyProperty.Register("DataObject", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property DataObject As Object
        Get
            Return CType(GetValue(DataObjectProperty), Object)
        End Get
        Set(value As Object)
            SetValue(DataObjectProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValueColumnProperty As DependencyProperty = DependencyProperty.Register("ValueColumn", GetType(String), GetType(JaltaRioDatePicker))
    Public Property ValueColumn As String
        Get
            Return CType(GetValue(ValueColumnProperty), String)
        End Get
        Set(value As String)
            SetValue(ValueColumnProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_AvisoProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Aviso", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Mensagem_Aviso As String
        Get
            Return CType(GetValue(Mensagem_AvisoProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_AvisoProperty, value)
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

    Public Shared ReadOnly Tipo_BuscaProperty As DependencyProperty = DependencyProperty.Register("Tipo_Busca", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Tipo_Busca As String
        Get
            Return CType(GetValue(Tipo_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_BuscaProperty, value)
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

    Public Shared ReadOnly Mensagem_Erro_VisivelProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro_Visivel", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Mensagem_Erro_Visivel As String
        Get
            Return CType(GetValue(Mensagem_Erro_VisivelProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_Erro_VisivelProperty, value)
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

    Public Shared ReadOnly Mostrar_TituloProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Titulo", GetType(Boolean), GetType(JaltaRioDatePicker))
    Public Property Mostrar_Titulo As Boolean
        Get
            Return CType(GetValue(Mostrar_TituloProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_TituloProperty As DependencyProperty = DependencyProperty.Register("Text_Titulo", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Text_Titulo As String
        Get
            Return CType(GetValue(Text_TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_TituloProperty, value)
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

    Public Shared ReadOnly PlaceHolder_TextProperty As DependencyProperty = DependencyProperty.Register("PlaceHolder_Text", GetType(String), GetType(JaltaRioDatePicker))
    Public Property PlaceHolder_Text As String
        Get
            Return CType(GetValue(PlaceHolder_TextProperty), String)
        End Get
        Set(value As String)
            SetValue(PlaceHolder_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValidacaoProperty As DependencyProperty = DependencyProperty.Register("Validacao", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property Validacao As Object
        Get
            Return CType(GetValue(ValidacaoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(ValidacaoProperty, value)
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

    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(JaltaRioDatePicker))
    Public Property Header As String
        Get
            Return CType(GetValue(HeaderProperty), String)
        End Get
        Set(value As String)
            SetValue(HeaderProperty, value)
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

    Public Shared ReadOnly CampoObrigatorioProperty As DependencyProperty = DependencyProperty.Register("CampoObrigatorio", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property CampoObrigatorio As Object
        Get
            Return CType(GetValue(CampoObrigatorioProperty), Object)
        End Get
        Set(value As Object)
            SetValue(CampoObrigatorioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayNameProperty As DependencyProperty = DependencyProperty.Register("DisplayName", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property DisplayName As Object
        Get
            Return CType(GetValue(DisplayNameProperty), Object)
        End Get
        Set(value As Object)
            SetValue(DisplayNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Lista_Campos_Pesquisa_NormalProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Lista_Campos_Pesquisa_Normal", GetType(Object), GetType(JaltaRioDatePicker))
    Public Property JaltaRio_Lista_Campos_Pesquisa_Normal As Object
        Get
            Return CType(GetValue(JaltaRio_Lista_Campos_Pesquisa_NormalProperty), Object)
        End Get
        Set(value As Object)
            SetValue(JaltaRio_Lista_Campos_Pesquisa_NormalProperty, value)
        End Set
    End Property
    #End Region

End Class

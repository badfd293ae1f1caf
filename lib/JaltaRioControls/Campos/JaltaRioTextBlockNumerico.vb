''' <summary>
''' Texto que mostra um número: o Valor aparece com o formato da tela (StringFormat, FormatString,
''' Formato "Moeda") ou com as casas decimais (DecimalPlaces, 2 quando não dadas).
''' </summary>
Public Class JaltaRioTextBlockNumerico
    Inherits TextBlock

    Public Shared ReadOnly ValorProperty As DependencyProperty = DependencyProperty.Register("Valor", GetType(Object), GetType(JaltaRioTextBlockNumerico), New PropertyMetadata(Nothing, AddressOf Formato_Mudou))
    Public Shared ReadOnly StringFormatProperty As DependencyProperty = DependencyProperty.Register("StringFormat", GetType(String), GetType(JaltaRioTextBlockNumerico), New PropertyMetadata(Nothing, AddressOf Formato_Mudou))
    Public Shared ReadOnly FormatStringProperty As DependencyProperty = DependencyProperty.Register("FormatString", GetType(String), GetType(JaltaRioTextBlockNumerico), New PropertyMetadata(Nothing, AddressOf Formato_Mudou))
    Public Shared ReadOnly FormatoProperty As DependencyProperty = DependencyProperty.Register("Formato", GetType(String), GetType(JaltaRioTextBlockNumerico), New PropertyMetadata(Nothing, AddressOf Formato_Mudou))
    Public Shared ReadOnly DecimalPlacesProperty As DependencyProperty = DependencyProperty.Register("DecimalPlaces", GetType(Integer), GetType(JaltaRioTextBlockNumerico), New PropertyMetadata(2, AddressOf Formato_Mudou))

    ''' <summary>Número mostrado (texto vazio quando Nothing).</summary>
    Public Property Valor As Object
        Get
            Return GetValue(ValorProperty)
        End Get
        Set(value As Object)
            SetValue(ValorProperty, value)
        End Set
    End Property

    Public Property StringFormat As String
        Get
            Return CStr(GetValue(StringFormatProperty))
        End Get
        Set(value As String)
            SetValue(StringFormatProperty, value)
        End Set
    End Property

    Public Property FormatString As String
        Get
            Return CStr(GetValue(FormatStringProperty))
        End Get
        Set(value As String)
            SetValue(FormatStringProperty, value)
        End Set
    End Property

    ''' <summary>"Moeda" mostra o valor como dinheiro.</summary>
    Public Property Formato As String
        Get
            Return CStr(GetValue(FormatoProperty))
        End Get
        Set(value As String)
            SetValue(FormatoProperty, value)
        End Set
    End Property

    Public Property DecimalPlaces As Integer
        Get
            Return CInt(GetValue(DecimalPlacesProperty))
        End Get
        Set(value As Integer)
            SetValue(DecimalPlacesProperty, value)
        End Set
    End Property

    Private Shared Sub Formato_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Bloco As JaltaRioTextBlockNumerico = CType(d, JaltaRioTextBlockNumerico)
        If Bloco.ReadLocalValue(ValorProperty) Is DependencyProperty.UnsetValue Then Return
        Bloco.Text = Bloco.Texto_Formatado()
    End Sub

    ''' <summary>O texto do valor no formato do bloco.</summary>
    Public Function Texto_Formatado() As String
        If Valor Is Nothing OrElse TypeOf Valor Is String AndAlso CStr(Valor) = "" Then Return ""
        Dim Numero As Decimal
        If TypeOf Valor Is String Then
            Numero = Regras_Numericas.Converter(CStr(Valor))
        Else
            Numero = Convert.ToDecimal(Valor)
        End If
        Dim Formato_Usado As String = If(Not String.IsNullOrEmpty(StringFormat), StringFormat, FormatString)
        If String.IsNullOrEmpty(Formato_Usado) AndAlso String.Equals(Formato, "Moeda", StringComparison.OrdinalIgnoreCase) Then Formato_Usado = "C" & DecimalPlaces
        Return Regras_Numericas.Formatar(Numero, Formato_Usado, DecimalPlaces)
    End Function

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Classe_TextoProperty As DependencyProperty = DependencyProperty.Register("Classe_Texto", GetType(String), GetType(JaltaRioTextBlockNumerico))
    Public Property Classe_Texto As String
        Get
            Return CType(GetValue(Classe_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Classe_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorNumericoProperty As DependencyProperty = DependencyProperty.Register("ValorNumerico", GetType(Object), GetType(JaltaRioTextBlockNumerico))
    Public Property ValorNumerico As Object
        Get
            Return GetValue(ValorNumericoProperty)
        End Get
        Set(value As Object)
            SetValue(ValorNumericoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FormatoNumericoProperty As DependencyProperty = DependencyProperty.Register("FormatoNumerico", GetType(String), GetType(JaltaRioTextBlockNumerico))
    Public Property FormatoNumerico As String
        Get
            Return CType(GetValue(FormatoNumericoProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatoNumericoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ZeroValorProperty As DependencyProperty = DependencyProperty.Register("ZeroValor", GetType(Boolean), GetType(JaltaRioTextBlockNumerico))
    Public Property ZeroValor As Boolean
        Get
            Return CType(GetValue(ZeroValorProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ZeroValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FormatoConsultaProperty As DependencyProperty = DependencyProperty.Register("FormatoConsulta", GetType(String), GetType(JaltaRioTextBlockNumerico))
    Public Property FormatoConsulta As String
        Get
            Return CType(GetValue(FormatoConsultaProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatoConsultaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BorderThicknessProperty As DependencyProperty = DependencyProperty.Register("BorderThickness", GetType(Integer), GetType(JaltaRioTextBlockNumerico))
    Public Property BorderThickness As Integer
        Get
            Return CType(GetValue(BorderThicknessProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(BorderThicknessProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabIndexProperty As DependencyProperty = DependencyProperty.Register("TabIndex", GetType(Integer), GetType(JaltaRioTextBlockNumerico))
    Public Property TabIndex As Integer
        Get
            Return CType(GetValue(TabIndexProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TabIndexProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabStopProperty As DependencyProperty = DependencyProperty.Register("TabStop", GetType(Boolean), GetType(JaltaRioTextBlockNumerico))
    Public Property TabStop As Boolean
        Get
            Return CType(GetValue(TabStopProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TabStopProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HorizontalContentAlignmentProperty As DependencyProperty = DependencyProperty.Register("HorizontalContentAlignment", GetType(String), GetType(JaltaRioTextBlockNumerico))
    Public Property HorizontalContentAlignment As String
        Get
            Return CType(GetValue(HorizontalContentAlignmentProperty), String)
        End Get
        Set(value As String)
            SetValue(HorizontalContentAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VerticalContentAlignmentProperty As DependencyProperty = DependencyProperty.Register("VerticalContentAlignment", GetType(String), GetType(JaltaRioTextBlockNumerico))
    Public Property VerticalContentAlignment As String
        Get
            Return CType(GetValue(VerticalContentAlignmentProperty), String)
        End Get
        Set(value As String)
            SetValue(VerticalContentAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly OnErro_ExibirMensagemTextBoxProperty As DependencyProperty = DependencyProperty.Register("OnErro_ExibirMensagemTextBox", GetType(Boolean), GetType(JaltaRioTextBlockNumerico))
    Public Property OnErro_ExibirMensagemTextBox As Boolean
        Get
            Return CType(GetValue(OnErro_ExibirMensagemTextBoxProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(OnErro_ExibirMensagemTextBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoFonteProperty As DependencyProperty = DependencyProperty.Register("TamanhoFonte", GetType(Double), GetType(JaltaRioTextBlockNumerico))
    Public Property TamanhoFonte As Double
        Get
            Return CType(GetValue(TamanhoFonteProperty), Double)
        End Get
        Set(value As Double)
            SetValue(TamanhoFonteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CasasDecimaisProperty As DependencyProperty = DependencyProperty.Register("CasasDecimais", GetType(Integer), GetType(JaltaRioTextBlockNumerico))
    Public Property CasasDecimais As Integer
        Get
            Return CType(GetValue(CasasDecimaisProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(CasasDecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PropriedadeProperty As DependencyProperty = DependencyProperty.Register("Propriedade", GetType(String), GetType(JaltaRioTextBlockNumerico))
    Public Property Propriedade As String
        Get
            Return CType(GetValue(PropriedadeProperty), String)
        End Get
        Set(value As String)
            SetValue(PropriedadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Font_TextoProperty As DependencyProperty = DependencyProperty.Register("Font_Texto", GetType(Object), GetType(JaltaRioTextBlockNumerico))
    Public Property Font_Texto As Object
        Get
            Return GetValue(Font_TextoProperty)
        End Get
        Set(value As Object)
            SetValue(Font_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(JaltaRioTextBlockNumerico))
    Public Property Value As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Font_CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Font_Cabecalho", GetType(Object), GetType(JaltaRioTextBlockNumerico))
    Public Property Font_Cabecalho As Object
        Get
            Return GetValue(Font_CabecalhoProperty)
        End Get
        Set(value As Object)
            SetValue(Font_CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_Alinhamento_HorizontalProperty As DependencyProperty = DependencyProperty.Register("Text_Alinhamento_Horizontal", GetType(String), GetType(JaltaRioTextBlockNumerico))
    Public Property Text_Alinhamento_Horizontal As String
        Get
            Return CType(GetValue(Text_Alinhamento_HorizontalProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_Alinhamento_HorizontalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_De_Casas_DecimaisProperty As DependencyProperty = DependencyProperty.Register("Numero_De_Casas_Decimais", GetType(Integer), GetType(JaltaRioTextBlockNumerico))
    Public Property Numero_De_Casas_Decimais As Integer
        Get
            Return CType(GetValue(Numero_De_Casas_DecimaisProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_De_Casas_DecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BorderBrushProperty As DependencyProperty = DependencyProperty.Register("BorderBrush", GetType(Object), GetType(JaltaRioTextBlockNumerico))
    Public Property BorderBrush As Object
        Get
            Return GetValue(BorderBrushProperty)
        End Get
        Set(value As Object)
            SetValue(BorderBrushProperty, value)
        End Set
    End Property
    #End Region

End Class

Public Class JaltaRioMenuItem
    Inherits MenuItem

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Style_ImagemProperty As DependencyProperty = DependencyProperty.Register("Style_Imagem", GetType(Object), GetType(JaltaRioMenuItem))
    Public Property Style_Imagem As Object
        Get
            Return GetValue(Style_ImagemProperty)
        End Get
        Set(value As Object)
            SetValue(Style_ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ClickModeProperty As DependencyProperty = DependencyProperty.Register("ClickMode", GetType(String), GetType(JaltaRioMenuItem))
    Public Property ClickMode As String
        Get
            Return CType(GetValue(ClickModeProperty), String)
        End Get
        Set(value As String)
            SetValue(ClickModeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DoubleTapAnimationProperty As DependencyProperty = DependencyProperty.Register("DoubleTapAnimation", GetType(Object), GetType(JaltaRioMenuItem))
    Public Property DoubleTapAnimation As Object
        Get
            Return GetValue(DoubleTapAnimationProperty)
        End Get
        Set(value As Object)
            SetValue(DoubleTapAnimationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BarraCorProperty As DependencyProperty = DependencyProperty.Register("BarraCor", GetType(String), GetType(JaltaRioMenuItem))
    Public Property BarraCor As String
        Get
            Return CType(GetValue(BarraCorProperty), String)
        End Get
        Set(value As String)
            SetValue(BarraCorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipTextProperty As DependencyProperty = DependencyProperty.Register("ToolTipText", GetType(String), GetType(JaltaRioMenuItem))
    Public Property ToolTipText As String
        Get
            Return CType(GetValue(ToolTipTextProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IconeProperty As DependencyProperty = DependencyProperty.Register("Icone", GetType(String), GetType(JaltaRioMenuItem))
    Public Property Icone As String
        Get
            Return CType(GetValue(IconeProperty), String)
        End Get
        Set(value As String)
            SetValue(IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ChecavelProperty As DependencyProperty = DependencyProperty.Register("Checavel", GetType(Object), GetType(JaltaRioMenuItem), New PropertyMetadata(Nothing, Sub(d, e) CType(d, MenuItem).IsCheckable = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Checavel As Object
        Get
            Return GetValue(ChecavelProperty)
        End Get
        Set(value As Object)
            SetValue(ChecavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_SugestaoProperty As DependencyProperty = DependencyProperty.Register("Texto_Sugestao", GetType(String), GetType(JaltaRioMenuItem))
    Public Property Texto_Sugestao As String
        Get
            Return CType(GetValue(Texto_SugestaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_SugestaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Texto_Tamanho", GetType(Double), GetType(JaltaRioMenuItem))
    Public Property Texto_Tamanho As Double
        Get
            Return CType(GetValue(Texto_TamanhoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Texto_TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_MarginProperty As DependencyProperty = DependencyProperty.Register("Texto_Margin", GetType(String), GetType(JaltaRioMenuItem))
    Public Property Texto_Margin As String
        Get
            Return CType(GetValue(Texto_MarginProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_MarginProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cabecalho_StaticProperty As DependencyProperty = DependencyProperty.Register("Cabecalho_Static", GetType(String), GetType(JaltaRioMenuItem))
    Public Property Cabecalho_Static As String
        Get
            Return CType(GetValue(Cabecalho_StaticProperty), String)
        End Get
        Set(value As String)
            SetValue(Cabecalho_StaticProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioMenuItem), New PropertyMetadata(Nothing, Sub(d, e) If CType(d, MenuItem).Header Is Nothing Then CType(d, MenuItem).Header = e.NewValue))
    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MouseLeft_ClickedProperty As DependencyProperty = DependencyProperty.Register("MouseLeft_Clicked", GetType(Boolean), GetType(JaltaRioMenuItem))
    Public Property MouseLeft_Clicked As Boolean
        Get
            Return CType(GetValue(MouseLeft_ClickedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MouseLeft_ClickedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Fundo_PainelProperty As DependencyProperty = DependencyProperty.Register("Cor_Fundo_Painel", GetType(String), GetType(JaltaRioMenuItem))
    Public Property Cor_Fundo_Painel As String
        Get
            Return CType(GetValue(Cor_Fundo_PainelProperty), String)
        End Get
        Set(value As String)
            SetValue(Cor_Fundo_PainelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_ImagemProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Imagem", GetType(Double), GetType(JaltaRioMenuItem))
    Public Property Tamanho_Imagem As Double
        Get
            Return CType(GetValue(Tamanho_ImagemProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Tamanho_ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GlyphProperty As DependencyProperty = DependencyProperty.Register("Glyph", GetType(Object), GetType(JaltaRioMenuItem))
    Public Property Glyph As Object
        Get
            Return GetValue(GlyphProperty)
        End Get
        Set(value As Object)
            SetValue(GlyphProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MenuItemsProperty As DependencyProperty = DependencyProperty.Register("MenuItems", GetType(Object), GetType(JaltaRioMenuItem))
    Public Property MenuItems As Object
        Get
            Return GetValue(MenuItemsProperty)
        End Get
        Set(value As Object)
            SetValue(MenuItemsProperty, value)
        End Set
    End Property
    #End Region

End Class

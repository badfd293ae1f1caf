Public Class JaltaRioButton_Gravar
    Inherits JaltaRioButton

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly GerenciarErroProperty As DependencyProperty = DependencyProperty.Register("GerenciarErro", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property GerenciarErro As Boolean
        Get
            Return CType(GetValue(GerenciarErroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(GerenciarErroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibirSubMenuProperty As DependencyProperty = DependencyProperty.Register("ExibirSubMenu", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property ExibirSubMenu As Boolean
        Get
            Return CType(GetValue(ExibirSubMenuProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibirSubMenuProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NormalBorderThicknessProperty As DependencyProperty = DependencyProperty.Register("NormalBorderThickness", GetType(Integer), GetType(JaltaRioButton_Gravar))
    Public Property NormalBorderThickness As Integer
        Get
            Return CType(GetValue(NormalBorderThicknessProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(NormalBorderThicknessProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoBasicoAvancadoProperty As DependencyProperty = DependencyProperty.Register("TipoBasicoAvancado", GetType(String), GetType(JaltaRioButton_Gravar))
    Public Property TipoBasicoAvancado As String
        Get
            Return CType(GetValue(TipoBasicoAvancadoProperty), String)
        End Get
        Set(value As String)
            SetValue(TipoBasicoAvancadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AncoraProperty As DependencyProperty = DependencyProperty.Register("Ancora", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property Ancora As Boolean
        Get
            Return CType(GetValue(AncoraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AncoraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Index_Cancela_DirtyProperty As DependencyProperty = DependencyProperty.Register("Index_Cancela_Dirty", GetType(Integer), GetType(JaltaRioButton_Gravar))
    Public Property Index_Cancela_Dirty As Integer
        Get
            Return CType(GetValue(Index_Cancela_DirtyProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Index_Cancela_DirtyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ConfereCamposProperty As DependencyProperty = DependencyProperty.Register("ConfereCampos", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property ConfereCampos As Boolean
        Get
            Return CType(GetValue(ConfereCamposProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ConfereCamposProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Validacao_CondicoesProperty As DependencyProperty = DependencyProperty.Register("Validacao_Condicoes", GetType(Object), GetType(JaltaRioButton_Gravar))
    Public Property Validacao_Condicoes As Object
        Get
            Return CType(GetValue(Validacao_CondicoesProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Validacao_CondicoesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EnabledProperty As DependencyProperty = DependencyProperty.Register("Enabled", GetType(Boolean), GetType(JaltaRioButton_Gravar))
    Public Property Enabled As Boolean
        Get
            Return CType(GetValue(EnabledProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagens_ValidacoesProperty As DependencyProperty = DependencyProperty.Register("Mensagens_Validacoes", GetType(Object), GetType(JaltaRioButton_Gravar))
    Public Property Mensagens_Validacoes As Object
        Get
            Return CType(GetValue(Mensagens_ValidacoesProperty), Object)
        End Get
        Set(value As Object)
            SetValue(Mensagens_ValidacoesProperty, value)
        End Set
    End Property
    #End Region

End Class

''' <summary>
''' Caixa de marcação das telas. Antes de marcar ou desmarcar avisa (Before_Checked/Before_UnChecked,
''' que podem cancelar a mudança) e depois confirma (After_Checked/After_UnChecked); Valor_Salvar é o
''' valor gravado no registro: Valor_Marcado quando marcada, Valor_Desmarcado quando não.
''' </summary>
Public Class JaltaRioCheckBox
    Inherits CheckBox
    Implements IJaltaRioControleBasico, IControle_Text_Align

    Private _Atualizando As Boolean

    Public Event Before_Checked(sender As Object, e As Before_Check_UnCheckedEventArgs)
    Public Event Before_UnChecked(sender As Object, e As Before_Check_UnCheckedEventArgs)
    Public Event After_Checked(sender As Object, e As RoutedEventArgs)
    Public Event After_UnChecked(sender As Object, e As RoutedEventArgs)

    Public Shared ReadOnly Valor_SalvarProperty As DependencyProperty = DependencyProperty.Register("Valor_Salvar", GetType(Object), GetType(JaltaRioCheckBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Valor_Salvar_Mudou))
    Public Shared ReadOnly Valor_MarcadoProperty As DependencyProperty = DependencyProperty.Register("Valor_Marcado", GetType(Object), GetType(JaltaRioCheckBox), New PropertyMetadata(True))
    Public Shared ReadOnly Valor_DesmarcadoProperty As DependencyProperty = DependencyProperty.Register("Valor_Desmarcado", GetType(Object), GetType(JaltaRioCheckBox), New PropertyMetadata(False))
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioCheckBox), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))
    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioCheckBox), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))

    ''' <summary>Valor que o registro grava para esta caixa.</summary>
    Public Property Valor_Salvar As Object
        Get
            Return GetValue(Valor_SalvarProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_SalvarProperty, value)
        End Set
    End Property

    Public Property Valor_Marcado As Object
        Get
            Return GetValue(Valor_MarcadoProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_MarcadoProperty, value)
        End Set
    End Property

    Public Property Valor_Desmarcado As Object
        Get
            Return GetValue(Valor_DesmarcadoProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_DesmarcadoProperty, value)
        End Set
    End Property

    ''' <summary>Texto da caixa (vira o conteúdo quando não há outro).</summary>
    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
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

    Private Shared Sub Texto_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Caixa As JaltaRioCheckBox = CType(d, JaltaRioCheckBox)
        If Caixa.Content Is Nothing OrElse TypeOf Caixa.Content Is String AndAlso CStr(Caixa.Content) = CStr(e.OldValue) Then Caixa.Content = e.NewValue
    End Sub

    Private Shared Sub Valor_Salvar_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Caixa As JaltaRioCheckBox = CType(d, JaltaRioCheckBox)
        If Caixa._Atualizando Then Return
        Caixa._Atualizando = True
        Try
            Caixa.IsChecked = Mesmo_Valor(e.NewValue, Caixa.Valor_Marcado)
        Finally
            Caixa._Atualizando = False
        End Try
    End Sub

    ''' <summary>Compara valores de tipos diferentes pelo texto ("1" = 1, "True" = True).</summary>
    Friend Shared Function Mesmo_Valor(a As Object, b As Object) As Boolean
        If a Is Nothing OrElse b Is Nothing Then Return a Is b
        Return String.Equals(Convert.ToString(a, Globalization.CultureInfo.InvariantCulture), Convert.ToString(b, Globalization.CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
    End Function

    Protected Overrides Sub OnToggle()
        Dim Vai_Marcar As Boolean = Not (IsChecked = True)
        Dim Args As New Before_Check_UnCheckedEventArgs()
        If Vai_Marcar Then
            RaiseEvent Before_Checked(Me, Args)
        Else
            RaiseEvent Before_UnChecked(Me, Args)
        End If
        If Args.Cancelar Then Return
        MyBase.OnToggle()
    End Sub

    Protected Overrides Sub OnChecked(e As RoutedEventArgs)
        MyBase.OnChecked(e)
        Guardar_Valor()
        RaiseEvent After_Checked(Me, e)
    End Sub

    Protected Overrides Sub OnUnchecked(e As RoutedEventArgs)
        MyBase.OnUnchecked(e)
        Guardar_Valor()
        RaiseEvent After_UnChecked(Me, e)
    End Sub

    Private Sub Guardar_Valor()
        If BindingOperations.GetBindingExpression(Me, Binding_Propriedade_DependenciaProperty) IsNot Nothing Then Binding_Propriedade_Dependencia = (IsChecked = True)
        If BindingOperations.GetBindingExpression(Me, BindingProperty) IsNot Nothing Then SetCurrentValue(BindingProperty, IsChecked = True)
        If _Atualizando Then Return
        If BindingOperations.GetBindingExpression(Me, Valor_SalvarProperty) Is Nothing AndAlso Valor_Salvar Is Nothing Then Return
        _Atualizando = True
        Try
            Valor_Salvar = If(IsChecked = True, Valor_Marcado, Valor_Desmarcado)
        Finally
            _Atualizando = False
        End Try
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly GerenciarErroProperty As DependencyProperty = DependencyProperty.Register("GerenciarErro", GetType(Boolean), GetType(JaltaRioCheckBox))
    Public Property GerenciarErro As Boolean
        Get
            Return CType(GetValue(GerenciarErroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(GerenciarErroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Chave_BuscaProperty As DependencyProperty = DependencyProperty.Register("Chave_Busca", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Chave_Busca As String
        Get
            Return CType(GetValue(Chave_BuscaProperty), String)
        End Get
        Set(value As String)
            SetValue(Chave_BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Chave_Busca_ValorProperty As DependencyProperty = DependencyProperty.Register("Chave_Busca_Valor", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Chave_Busca_Valor As String
        Get
            Return CType(GetValue(Chave_Busca_ValorProperty), String)
        End Get
        Set(value As String)
            SetValue(Chave_Busca_ValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SomenteLeituraProperty As DependencyProperty = DependencyProperty.Register("SomenteLeitura", GetType(Object), GetType(JaltaRioCheckBox), New PropertyMetadata(Nothing, Sub(d, e) CType(d, CheckBox).IsHitTestVisible = Not Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property SomenteLeitura As Object
        Get
            Return GetValue(SomenteLeituraProperty)
        End Get
        Set(value As Object)
            SetValue(SomenteLeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly YES_NOProperty As DependencyProperty = DependencyProperty.Register("YES_NO", GetType(Boolean), GetType(JaltaRioCheckBox))
    Public Property YES_NO As Boolean
        Get
            Return CType(GetValue(YES_NOProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(YES_NOProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioCheckBox_Label_PosicaoProperty As DependencyProperty = DependencyProperty.Register("JaltaRioCheckBox_Label_Posicao", GetType(String), GetType(JaltaRioCheckBox))
    Public Property JaltaRioCheckBox_Label_Posicao As String
        Get
            Return CType(GetValue(JaltaRioCheckBox_Label_PosicaoProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioCheckBox_Label_PosicaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioCheckBox_Label_Fonte_EstiloProperty As DependencyProperty = DependencyProperty.Register("JaltaRioCheckBox_Label_Fonte_Estilo", GetType(String), GetType(JaltaRioCheckBox))
    Public Property JaltaRioCheckBox_Label_Fonte_Estilo As String
        Get
            Return CType(GetValue(JaltaRioCheckBox_Label_Fonte_EstiloProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioCheckBox_Label_Fonte_EstiloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Contente_TextoProperty As DependencyProperty = DependencyProperty.Register("Contente_Texto", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Contente_Texto As String
        Get
            Return CType(GetValue(Contente_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Contente_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Alinhamento_VerticalProperty As DependencyProperty = DependencyProperty.Register("Alinhamento_Vertical", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Alinhamento_Vertical As String
        Get
            Return CType(GetValue(Alinhamento_VerticalProperty), String)
        End Get
        Set(value As String)
            SetValue(Alinhamento_VerticalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextWrappingProperty As DependencyProperty = DependencyProperty.Register("TextWrapping", GetType(String), GetType(JaltaRioCheckBox))
    Public Property TextWrapping As String
        Get
            Return CType(GetValue(TextWrappingProperty), String)
        End Get
        Set(value As String)
            SetValue(TextWrappingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StyleCheckBoxProperty As DependencyProperty = DependencyProperty.Register("StyleCheckBox", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property StyleCheckBox As Object
        Get
            Return GetValue(StyleCheckBoxProperty)
        End Get
        Set(value As Object)
            SetValue(StyleCheckBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CheckedColorProperty As DependencyProperty = DependencyProperty.Register("CheckedColor", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property CheckedColor As Object
        Get
            Return GetValue(CheckedColorProperty)
        End Get
        Set(value As Object)
            SetValue(CheckedColorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly UncheckedColorProperty As DependencyProperty = DependencyProperty.Register("UncheckedColor", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property UncheckedColor As Object
        Get
            Return GetValue(UncheckedColorProperty)
        End Get
        Set(value As Object)
            SetValue(UncheckedColorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_DisplayProperty As DependencyProperty = DependencyProperty.Register("Texto_Display", GetType(String), GetType(JaltaRioCheckBox), New PropertyMetadata(Nothing, Sub(d, e) If CType(d, CheckBox).Content Is Nothing Then CType(d, CheckBox).Content = e.NewValue))
    Public Property Texto_Display As String
        Get
            Return CType(GetValue(Texto_DisplayProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_DisplayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_NegritoProperty As DependencyProperty = DependencyProperty.Register("Fonte_Negrito", GetType(Boolean), GetType(JaltaRioCheckBox))
    Public Property Fonte_Negrito As Boolean
        Get
            Return CType(GetValue(Fonte_NegritoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Fonte_NegritoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioCheckBox), New PropertyMetadata(Nothing, Sub(d, e) If CType(d, CheckBox).Content Is Nothing Then CType(d, CheckBox).Content = e.NewValue))
    Public Property Texto As String
        Get
            Return CType(GetValue(TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(JaltaRioCheckBox), New PropertyMetadata(Nothing, Sub(d, e) If CType(d, CheckBox).Content Is Nothing Then CType(d, CheckBox).Content = e.NewValue))
    Public Property Label As String
        Get
            Return CType(GetValue(LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TeletypeProperty As DependencyProperty = DependencyProperty.Register("Teletype", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Teletype As String
        Get
            Return CType(GetValue(TeletypeProperty), String)
        End Get
        Set(value As String)
            SetValue(TeletypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tag1Property As DependencyProperty = DependencyProperty.Register("Tag1", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Tag1 As String
        Get
            Return CType(GetValue(Tag1Property), String)
        End Get
        Set(value As String)
            SetValue(Tag1Property, value)
        End Set
    End Property

    Public Shared ReadOnly IsSelectableProperty As DependencyProperty = DependencyProperty.Register("IsSelectable", GetType(Boolean), GetType(JaltaRioCheckBox))
    Public Property IsSelectable As Boolean
        Get
            Return CType(GetValue(IsSelectableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsSelectableProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Zoom_aplicadoProperty As DependencyProperty = DependencyProperty.Register("Zoom_aplicado", GetType(Double), GetType(JaltaRioCheckBox))
    Public Property Zoom_aplicado As Double
        Get
            Return CType(GetValue(Zoom_aplicadoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Zoom_aplicadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LegendaProperty As DependencyProperty = DependencyProperty.Register("Legenda", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Legenda As String
        Get
            Return CType(GetValue(LegendaProperty), String)
        End Get
        Set(value As String)
            SetValue(LegendaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescricaoProperty As DependencyProperty = DependencyProperty.Register("Descricao", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Descricao As String
        Get
            Return CType(GetValue(DescricaoProperty), String)
        End Get
        Set(value As String)
            SetValue(DescricaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_Visibility_RowsCharacters_BarInferiorProperty As DependencyProperty = DependencyProperty.Register("Padrao_Visibility_RowsCharacters_BarInferior", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Padrao_Visibility_RowsCharacters_BarInferior As String
        Get
            Return CType(GetValue(Padrao_Visibility_RowsCharacters_BarInferiorProperty), String)
        End Get
        Set(value As String)
            SetValue(Padrao_Visibility_RowsCharacters_BarInferiorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhe_TabelaProperty As DependencyProperty = DependencyProperty.Register("Detalhe_Tabela", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Detalhe_Tabela As String
        Get
            Return CType(GetValue(Detalhe_TabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Detalhe_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelecionadoProperty As DependencyProperty = DependencyProperty.Register("Selecionado", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property Selecionado As Object
        Get
            Return GetValue(SelecionadoProperty)
        End Get
        Set(value As Object)
            SetValue(SelecionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Template_CheckBox_Padrao_TransparenteProperty As DependencyProperty = DependencyProperty.Register("Template_CheckBox_Padrao_Transparente", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property Template_CheckBox_Padrao_Transparente As Object
        Get
            Return GetValue(Template_CheckBox_Padrao_TransparenteProperty)
        End Get
        Set(value As Object)
            SetValue(Template_CheckBox_Padrao_TransparenteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabelaProperty As DependencyProperty = DependencyProperty.Register("Tabela", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Tabela As String
        Get
            Return CType(GetValue(TabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColunaProperty As DependencyProperty = DependencyProperty.Register("Coluna", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Coluna As String
        Get
            Return CType(GetValue(ColunaProperty), String)
        End Get
        Set(value As String)
            SetValue(ColunaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_CampoProperty As DependencyProperty = DependencyProperty.Register("Nome_Campo", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Nome_Campo As String
        Get
            Return CType(GetValue(Nome_CampoProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Textos_CheckBoxProperty As DependencyProperty = DependencyProperty.Register("Textos_CheckBox", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Textos_CheckBox As String
        Get
            Return CType(GetValue(Textos_CheckBoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Textos_CheckBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Icones_CheckBoxProperty As DependencyProperty = DependencyProperty.Register("Icones_CheckBox", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Icones_CheckBox As String
        Get
            Return CType(GetValue(Icones_CheckBoxProperty), String)
        End Get
        Set(value As String)
            SetValue(Icones_CheckBoxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StyleUniqueKeyProperty As DependencyProperty = DependencyProperty.Register("StyleUniqueKey", GetType(String), GetType(JaltaRioCheckBox))
    Public Property StyleUniqueKey As String
        Get
            Return CType(GetValue(StyleUniqueKeyProperty), String)
        End Get
        Set(value As String)
            SetValue(StyleUniqueKeyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SiglaProperty As DependencyProperty = DependencyProperty.Register("Sigla", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Sigla As String
        Get
            Return CType(GetValue(SiglaProperty), String)
        End Get
        Set(value As String)
            SetValue(SiglaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelPositionProperty As DependencyProperty = DependencyProperty.Register("LabelPosition", GetType(String), GetType(JaltaRioCheckBox))
    Public Property LabelPosition As String
        Get
            Return CType(GetValue(LabelPositionProperty), String)
        End Get
        Set(value As String)
            SetValue(LabelPositionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelStyleProperty As DependencyProperty = DependencyProperty.Register("LabelStyle", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property LabelStyle As Object
        Get
            Return GetValue(LabelStyleProperty)
        End Get
        Set(value As Object)
            SetValue(LabelStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ThreeStateProperty As DependencyProperty = DependencyProperty.Register("ThreeState", GetType(Boolean), GetType(JaltaRioCheckBox))
    Public Property ThreeState As Boolean
        Get
            Return CType(GetValue(ThreeStateProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ThreeStateProperty, value)
        End Set
    End Property

    ''' <summary>The value the box shows and edits (bound two-way), as Binding_Propriedade_Dependencia.</summary>
    Public Shared ReadOnly BindingProperty As DependencyProperty = DependencyProperty.Register("Binding", GetType(Object), GetType(JaltaRioCheckBox),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, JaltaRioCheckBox).IsChecked = CBool(e.NewValue)))
    Public Property Binding As Object
        Get
            Return GetValue(BindingProperty)
        End Get
        Set(value As Object)
            SetValue(BindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CheckBox_TipoProperty As DependencyProperty = DependencyProperty.Register("CheckBox_Tipo", GetType(String), GetType(JaltaRioCheckBox))
    Public Property CheckBox_Tipo As String
        Get
            Return CType(GetValue(CheckBox_TipoProperty), String)
        End Get
        Set(value As String)
            SetValue(CheckBox_TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Label_SeparadoProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Label_Separado", GetType(Boolean), GetType(JaltaRioCheckBox))
    Public Property Mostrar_Label_Separado As Boolean
        Get
            Return CType(GetValue(Mostrar_Label_SeparadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Label_SeparadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Checked_LabelProperty As DependencyProperty = DependencyProperty.Register("Checked_Label", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Checked_Label As String
        Get
            Return CType(GetValue(Checked_LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(Checked_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Unchecked_LabelProperty As DependencyProperty = DependencyProperty.Register("Unchecked_Label", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Unchecked_Label As String
        Get
            Return CType(GetValue(Unchecked_LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(Unchecked_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Proxima_Tecla_EnterProperty As DependencyProperty = DependencyProperty.Register("Proxima_Tecla_Enter", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property Proxima_Tecla_Enter As Object
        Get
            Return GetValue(Proxima_Tecla_EnterProperty)
        End Get
        Set(value As Object)
            SetValue(Proxima_Tecla_EnterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_FocoProperty As DependencyProperty = DependencyProperty.Register("Tipo_Foco", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Tipo_Foco As String
        Get
            Return CType(GetValue(Tipo_FocoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_FocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CheckBoxTextoProperty As DependencyProperty = DependencyProperty.Register("CheckBoxTexto", GetType(String), GetType(JaltaRioCheckBox), New PropertyMetadata(Nothing, Sub(d, e) If CType(d, CheckBox).Content Is Nothing Then CType(d, CheckBox).Content = e.NewValue))
    Public Property CheckBoxTexto As String
        Get
            Return CType(GetValue(CheckBoxTextoProperty), String)
        End Get
        Set(value As String)
            SetValue(CheckBoxTextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Tradutor_ChaveProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Tradutor_Chave", GetType(String), GetType(JaltaRioCheckBox))
    Public Property JaltaRio_Tradutor_Chave As String
        Get
            Return CType(GetValue(JaltaRio_Tradutor_ChaveProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRio_Tradutor_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CentroProperty As DependencyProperty = DependencyProperty.Register("Centro", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Centro As String
        Get
            Return CType(GetValue(CentroProperty), String)
        End Get
        Set(value As String)
            SetValue(CentroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ContornoProperty As DependencyProperty = DependencyProperty.Register("Contorno", GetType(Boolean), GetType(JaltaRioCheckBox))
    Public Property Contorno As Boolean
        Get
            Return CType(GetValue(ContornoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ContornoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_AvisoProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Aviso", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Mensagem_Aviso As String
        Get
            Return CType(GetValue(Mensagem_AvisoProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_AvisoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ObservacaoProperty As DependencyProperty = DependencyProperty.Register("Observacao", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Observacao As String
        Get
            Return CType(GetValue(ObservacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(ObservacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Padrao_CheckedProperty As DependencyProperty = DependencyProperty.Register("Padrao_Checked", GetType(Boolean), GetType(JaltaRioCheckBox))
    Public Property Padrao_Checked As Boolean
        Get
            Return CType(GetValue(Padrao_CheckedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Padrao_CheckedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextBloqueadoProperty As DependencyProperty = DependencyProperty.Register("TextBloqueado", GetType(String), GetType(JaltaRioCheckBox))
    Public Property TextBloqueado As String
        Get
            Return CType(GetValue(TextBloqueadoProperty), String)
        End Get
        Set(value As String)
            SetValue(TextBloqueadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Classe_DadosProperty As DependencyProperty = DependencyProperty.Register("Classe_Dados", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property Classe_Dados As Object
        Get
            Return GetValue(Classe_DadosProperty)
        End Get
        Set(value As Object)
            SetValue(Classe_DadosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Etiqueta", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Etiqueta As String
        Get
            Return CType(GetValue(EtiquetaProperty), String)
        End Get
        Set(value As String)
            SetValue(EtiquetaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CampoProperty As DependencyProperty = DependencyProperty.Register("Campo", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Campo As String
        Get
            Return CType(GetValue(CampoProperty), String)
        End Get
        Set(value As String)
            SetValue(CampoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FonteTamanhoProperty As DependencyProperty = DependencyProperty.Register("FonteTamanho", GetType(Double), GetType(JaltaRioCheckBox))
    Public Property FonteTamanho As Double
        Get
            Return CType(GetValue(FonteTamanhoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(FonteTamanhoProperty, value)
        End Set
    End Property

    ''' <summary>A value bound both ways to the box: the box shows it ticked when it is True and gives back whether it is ticked.</summary>
    Public Shared ReadOnly Binding_Propriedade_DependenciaProperty As DependencyProperty = DependencyProperty.Register("Binding_Propriedade_Dependencia", GetType(Object), GetType(JaltaRioCheckBox),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) If e.NewValue IsNot Nothing Then CType(d, JaltaRioCheckBox).IsChecked = CBool(e.NewValue)))
    Public Property Binding_Propriedade_Dependencia As Object
        Get
            Return GetValue(Binding_Propriedade_DependenciaProperty)
        End Get
        Set(value As Object)
            SetValue(Binding_Propriedade_DependenciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Vertical_PaddingProperty As DependencyProperty = DependencyProperty.Register("Vertical_Padding", GetType(Integer), GetType(JaltaRioCheckBox))
    Public Property Vertical_Padding As Integer
        Get
            Return CType(GetValue(Vertical_PaddingProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Vertical_PaddingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_LabelProperty As DependencyProperty = DependencyProperty.Register("Text_Label", GetType(String), GetType(JaltaRioCheckBox))
    Public Property Text_Label As String
        Get
            Return CType(GetValue(Text_LabelProperty), String)
        End Get
        Set(value As String)
            SetValue(Text_LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ForceCorProperty As DependencyProperty = DependencyProperty.Register("ForceCor", GetType(String), GetType(JaltaRioCheckBox))
    Public Property ForceCor As String
        Get
            Return CType(GetValue(ForceCorProperty), String)
        End Get
        Set(value As String)
            SetValue(ForceCorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_HelpProperty As DependencyProperty = DependencyProperty.Register("IdealSoft_Help", GetType(String), GetType(JaltaRioCheckBox))
    Public Property IdealSoft_Help As String
        Get
            Return CType(GetValue(IdealSoft_HelpProperty), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_HelpProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_ToolTip_2Property As DependencyProperty = DependencyProperty.Register("IdealSoft_ToolTip_2", GetType(String), GetType(JaltaRioCheckBox))
    Public Property IdealSoft_ToolTip_2 As String
        Get
            Return CType(GetValue(IdealSoft_ToolTip_2Property), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_ToolTip_2Property, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_ToolTip_3Property As DependencyProperty = DependencyProperty.Register("IdealSoft_ToolTip_3", GetType(String), GetType(JaltaRioCheckBox))
    Public Property IdealSoft_ToolTip_3 As String
        Get
            Return CType(GetValue(IdealSoft_ToolTip_3Property), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_ToolTip_3Property, value)
        End Set
    End Property

    Public Shared ReadOnly Check_State_TypeProperty As DependencyProperty = DependencyProperty.Register("Check_State_Type", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property Check_State_Type As Object
        Get
            Return GetValue(Check_State_TypeProperty)
        End Get
        Set(value As Object)
            SetValue(Check_State_TypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_ToolTip_1Property As DependencyProperty = DependencyProperty.Register("IdealSoft_ToolTip_1", GetType(String), GetType(JaltaRioCheckBox))
    Public Property IdealSoft_ToolTip_1 As String
        Get
            Return CType(GetValue(IdealSoft_ToolTip_1Property), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_ToolTip_1Property, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioParametersProperty As DependencyProperty = DependencyProperty.Register("JaltaRioParameters", GetType(Object), GetType(JaltaRioCheckBox))
    Public Property JaltaRioParameters As Object
        Get
            Return GetValue(JaltaRioParametersProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRioParametersProperty, value)
        End Set
    End Property
    #End Region

End Class

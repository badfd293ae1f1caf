''' <summary>
''' Botão de opção das telas: avisa antes de marcar (Before_Checked, que pode cancelar) e depois de
''' marcar ou desmarcar (After_Checked/After_UnChecked).
''' </summary>
Public Class JaltaRioRadioButton
    Inherits RadioButton
    Implements IJaltaRioControleBasico, IControle_Text_Align

    Public Event Before_Checked(sender As Object, e As Before_Check_UnCheckedEventArgs)
    Public Event After_Checked(sender As Object, e As RoutedEventArgs)
    Public Event After_UnChecked(sender As Object, e As RoutedEventArgs)

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioRadioButton), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))
    Public Shared ReadOnly HabilitadoProperty As DependencyProperty = DependencyProperty.Register("Habilitado", GetType(Boolean), GetType(JaltaRioRadioButton), New PropertyMetadata(True, AddressOf Habilitado_Mudou))

    ''' <summary>Texto do botão (vira o conteúdo quando não há outro).</summary>
    Public Property Texto As String
        Get
            Return CStr(GetValue(TextoProperty))
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    ''' <summary>O mesmo que IsEnabled, como o XAML das telas o escreve.</summary>
    Public Property Habilitado As Boolean
        Get
            Return CBool(GetValue(HabilitadoProperty))
        End Get
        Set(value As Boolean)
            SetValue(HabilitadoProperty, value)
        End Set
    End Property

    Private Shared Sub Texto_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Botao As JaltaRioRadioButton = CType(d, JaltaRioRadioButton)
        If Botao.Content Is Nothing Then Botao.Content = e.NewValue
    End Sub

    Private Shared Sub Habilitado_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, JaltaRioRadioButton).IsEnabled = CBool(e.NewValue)
    End Sub

    Protected Overrides Sub OnToggle()
        If IsChecked <> True Then
            Dim Args As New Before_Check_UnCheckedEventArgs()
            RaiseEvent Before_Checked(Me, Args)
            If Args.Cancelar Then Return
        End If
        MyBase.OnToggle()
    End Sub

    Protected Overrides Sub OnChecked(e As RoutedEventArgs)
        MyBase.OnChecked(e)
        RaiseEvent After_Checked(Me, e)
    End Sub

    Protected Overrides Sub OnUnchecked(e As RoutedEventArgs)
        MyBase.OnUnchecked(e)
        RaiseEvent After_UnChecked(Me, e)
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly API_AgendamentosProperty As DependencyProperty = DependencyProperty.Register("API_Agendamentos", GetType(Boolean), GetType(JaltaRioRadioButton))
    Public Property API_Agendamentos As Boolean
        Get
            Return CType(GetValue(API_AgendamentosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(API_AgendamentosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Parent_BackgroundProperty As DependencyProperty = DependencyProperty.Register("Parent_Background", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Parent_Background As String
        Get
            Return CType(GetValue(Parent_BackgroundProperty), String)
        End Get
        Set(value As String)
            SetValue(Parent_BackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tag1Property As DependencyProperty = DependencyProperty.Register("Tag1", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Tag1 As String
        Get
            Return CType(GetValue(Tag1Property), String)
        End Get
        Set(value As String)
            SetValue(Tag1Property, value)
        End Set
    End Property

    Public Shared ReadOnly Zoom_aplicadoProperty As DependencyProperty = DependencyProperty.Register("Zoom_aplicado", GetType(Double), GetType(JaltaRioRadioButton))
    Public Property Zoom_aplicado As Double
        Get
            Return CType(GetValue(Zoom_aplicadoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Zoom_aplicadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioRadioButton))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataObjectProperty As DependencyProperty = DependencyProperty.Register("DataObject", GetType(Object), GetType(JaltaRioRadioButton))
    Public Property DataObject As Object
        Get
            Return GetValue(DataObjectProperty)
        End Get
        Set(value As Object)
            SetValue(DataObjectProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValueColumnProperty As DependencyProperty = DependencyProperty.Register("ValueColumn", GetType(String), GetType(JaltaRioRadioButton), New PropertyMetadata(Nothing, AddressOf ValueColumn_Mudou))
    Public Property ValueColumn As String
        Get
            Return CType(GetValue(ValueColumnProperty), String)
        End Get
        Set(value As String)
            SetValue(ValueColumnProperty, value)
        End Set
    End Property

    ''' <summary>O botão marcado é o membro de DataObject que ValueColumn nomeia, a não ser que o próprio botão ligue IsChecked.</summary>
    Private Shared Sub ValueColumn_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If String.IsNullOrEmpty(CStr(e.NewValue)) OrElse BindingOperations.IsDataBound(d, IsCheckedProperty) Then Return
        BindingOperations.SetBinding(d, IsCheckedProperty, New Binding("DataObject." & CStr(e.NewValue)) With {.RelativeSource = RelativeSource.Self, .Mode = BindingMode.TwoWay})
    End Sub

    Public Shared ReadOnly LabelTextProperty As DependencyProperty = DependencyProperty.Register("LabelText", GetType(Object), GetType(JaltaRioRadioButton))
    Public Property LabelText As Object
        Get
            Return GetValue(LabelTextProperty)
        End Get
        Set(value As Object)
            SetValue(LabelTextProperty, value)
        End Set
    End Property
    #End Region

End Class

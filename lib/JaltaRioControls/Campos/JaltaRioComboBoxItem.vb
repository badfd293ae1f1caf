Public Class JaltaRioComboBoxItem
    Inherits ComboBoxItem

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Integer), GetType(JaltaRioComboBoxItem))
    Public Property Value As Integer
        Get
            Return CType(GetValue(ValueProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdProperty As DependencyProperty = DependencyProperty.Register("Id", GetType(Integer), GetType(JaltaRioComboBoxItem))
    Public Property Id As Integer
        Get
            Return CType(GetValue(IdProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(IdProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayMemberPathProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberPath", GetType(String), GetType(JaltaRioComboBoxItem))
    Public Property DisplayMemberPath As String
        Get
            Return CType(GetValue(DisplayMemberPathProperty), String)
        End Get
        Set(value As String)
            SetValue(DisplayMemberPathProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_ComboEnumProperty As DependencyProperty = DependencyProperty.Register("Valor_ComboEnum", GetType(Object), GetType(JaltaRioComboBoxItem))
    Public Property Valor_ComboEnum As Object
        Get
            Return GetValue(Valor_ComboEnumProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_ComboEnumProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorProperty As DependencyProperty = DependencyProperty.Register("Valor", GetType(String), GetType(JaltaRioComboBoxItem))
    Public Property Valor As String
        Get
            Return CType(GetValue(ValorProperty), String)
        End Get
        Set(value As String)
            SetValue(ValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelecionadoProperty As DependencyProperty = DependencyProperty.Register("Selecionado", GetType(Object), GetType(JaltaRioComboBoxItem), New PropertyMetadata(Nothing, Sub(d, e) CType(d, ComboBoxItem).IsSelected = Regras_Validacao.Eh_Verdadeiro(e.NewValue)))
    Public Property Selecionado As Object
        Get
            Return GetValue(SelecionadoProperty)
        End Get
        Set(value As Object)
            SetValue(SelecionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ConteudoProperty As DependencyProperty = DependencyProperty.Register("Conteudo", GetType(String), GetType(JaltaRioComboBoxItem), New PropertyMetadata(Nothing, Sub(d, e) CType(d, ComboBoxItem).Content = e.NewValue))
    Public Property Conteudo As String
        Get
            Return CType(GetValue(ConteudoProperty), String)
        End Get
        Set(value As String)
            SetValue(ConteudoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NãoAtivaLinhaModificadaProperty As DependencyProperty = DependencyProperty.Register("NãoAtivaLinhaModificada", GetType(Boolean), GetType(JaltaRioComboBoxItem))
    Public Property NãoAtivaLinhaModificada As Boolean
        Get
            Return CType(GetValue(NãoAtivaLinhaModificadaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(NãoAtivaLinhaModificadaProperty, value)
        End Set
    End Property
    #End Region

End Class

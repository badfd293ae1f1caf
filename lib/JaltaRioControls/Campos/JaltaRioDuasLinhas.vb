''' <summary>
''' Duas linhas de texto num item de lista (ex.: código em cima, nome embaixo); Inativo esmaece o
''' item e Fixo o põe em negrito.
''' </summary>
Public Class JaltaRioDuasLinhas
    Inherits StackPanel

    Private ReadOnly _Linha1 As New TextBlock With {.FontSize = 10, .Foreground = Brushes.Gray}
    Private ReadOnly _Linha2 As New TextBlock With {.TextTrimming = TextTrimming.CharacterEllipsis}

    Public Sub New()
        Children.Add(_Linha1)
        Children.Add(_Linha2)
    End Sub

    Friend Sub Mostrar(Linha As Integer, Valor As Object)
        If Linha = 0 Then _Linha1.Text = Convert.ToString(Valor) Else _Linha2.Text = Convert.ToString(Valor)
    End Sub

    Friend Sub Negrito(Sim As Boolean)
        _Linha2.FontWeight = If(Sim, FontWeights.Bold, FontWeights.Normal)
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Linha1Property As DependencyProperty = DependencyProperty.Register("Linha1", GetType(Object), GetType(JaltaRioDuasLinhas), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioDuasLinhas).Mostrar(0, e.NewValue)))
    Public Property Linha1 As Object
        Get
            Return GetValue(Linha1Property)
        End Get
        Set(value As Object)
            SetValue(Linha1Property, value)
        End Set
    End Property

    Public Shared ReadOnly Linha2Property As DependencyProperty = DependencyProperty.Register("Linha2", GetType(Object), GetType(JaltaRioDuasLinhas), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioDuasLinhas).Mostrar(1, e.NewValue)))
    Public Property Linha2 As Object
        Get
            Return GetValue(Linha2Property)
        End Get
        Set(value As Object)
            SetValue(Linha2Property, value)
        End Set
    End Property

    Public Shared ReadOnly InativoProperty As DependencyProperty = DependencyProperty.Register("Inativo", GetType(Object), GetType(JaltaRioDuasLinhas), New PropertyMetadata(Nothing, Sub(d, e) CType(d, StackPanel).Opacity = If(Regras_Validacao.Eh_Verdadeiro(e.NewValue), 0.5, 1.0)))
    Public Property Inativo As Object
        Get
            Return GetValue(InativoProperty)
        End Get
        Set(value As Object)
            SetValue(InativoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FixoProperty As DependencyProperty = DependencyProperty.Register("Fixo", GetType(Object), GetType(JaltaRioDuasLinhas), New PropertyMetadata(Nothing, Sub(d, e) CType(d, JaltaRioDuasLinhas).Negrito(Regras_Validacao.Eh_Verdadeiro(e.NewValue))))
    Public Property Fixo As Object
        Get
            Return GetValue(FixoProperty)
        End Get
        Set(value As Object)
            SetValue(FixoProperty, value)
        End Set
    End Property
    #End Region

End Class

''' <summary>Title of a section of a screen: the text over a bar, with its font size, weight and heights.</summary>
Public Class JaltaRioPainelTitulo
    Inherits ContentControl

    Public Sub New()
        Dim Texto As New TextBlock With {.VerticalAlignment = VerticalAlignment.Bottom}
        Texto.SetBinding(TextBlock.TextProperty, New Binding("Titulo") With {.Source = Me})
        Texto.SetBinding(TextBlock.FontSizeProperty, New Binding("Fonte_Titulo_Tamanho") With {.Source = Me})
        Texto.SetBinding(TextBlock.FontWeightProperty, New Binding("Negrito") With {.Source = Me})
        Texto.SetBinding(TextBlock.HeightProperty, New Binding("Altura_Titulo") With {.Source = Me})
        Dim Barra As New Border
        Barra.SetBinding(Border.BackgroundProperty, New Binding("Foreground") With {.Source = Me})
        Barra.SetBinding(Border.HeightProperty, New Binding("Altura_Barra") With {.Source = Me, .Converter = New Altura_Linha})
        Dim Painel As New StackPanel
        Painel.Children.Add(Texto)
        Painel.Children.Add(Barra)
        Content = Painel
    End Sub

    ''' <summary>Altura_Barra is the height of the whole title bar; the line under the text takes a tenth of it.</summary>
    Private Class Altura_Linha
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return Math.Max(1.0, CDbl(value) / 10)
        End Function
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return CDbl(value) * 10
        End Function
    End Class

    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioPainelTitulo))
    Public Property Titulo As String
        Get
            Return CStr(GetValue(TituloProperty))
        End Get
        Set(value As String)
            SetValue(TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_Titulo_TamanhoProperty As DependencyProperty = DependencyProperty.Register("Fonte_Titulo_Tamanho", GetType(Double), GetType(JaltaRioPainelTitulo), New PropertyMetadata(14.0))
    Public Property Fonte_Titulo_Tamanho As Double
        Get
            Return CDbl(GetValue(Fonte_Titulo_TamanhoProperty))
        End Get
        Set(value As Double)
            SetValue(Fonte_Titulo_TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NegritoProperty As DependencyProperty = DependencyProperty.Register("Negrito", GetType(FontWeight), GetType(JaltaRioPainelTitulo), New PropertyMetadata(FontWeights.Bold))
    Public Property Negrito As FontWeight
        Get
            Return CType(GetValue(NegritoProperty), FontWeight)
        End Get
        Set(value As FontWeight)
            SetValue(NegritoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Altura_BarraProperty As DependencyProperty = DependencyProperty.Register("Altura_Barra", GetType(Double), GetType(JaltaRioPainelTitulo), New PropertyMetadata(3.0))
    Public Property Altura_Barra As Double
        Get
            Return CDbl(GetValue(Altura_BarraProperty))
        End Get
        Set(value As Double)
            SetValue(Altura_BarraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Altura_TituloProperty As DependencyProperty = DependencyProperty.Register("Altura_Titulo", GetType(Double), GetType(JaltaRioPainelTitulo), New PropertyMetadata(28.0))
    Public Property Altura_Titulo As Double
        Get
            Return CDbl(GetValue(Altura_TituloProperty))
        End Get
        Set(value As Double)
            SetValue(Altura_TituloProperty, value)
        End Set
    End Property

End Class

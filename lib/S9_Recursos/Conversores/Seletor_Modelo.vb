''' <summary>
''' Escolhe o modelo de uma célula pela propriedade Propriedade do item (ou pelo próprio item, sem ela):
''' Modelo_Verdadeiro quando preenchida, Modelo_Falso quando não. Sem modelos definidos, a célula mostra o valor
''' como texto (ou caixa marcada, para valores Boolean).
''' </summary>
Public Class Seletor_Modelo
    Inherits DataTemplateSelector

    Public Property Propriedade As String

    Public Property Modelo_Verdadeiro As DataTemplate

    Public Property Modelo_Falso As DataTemplate

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        Dim Valor = item
        If item IsNot Nothing AndAlso Not String.IsNullOrEmpty(Propriedade) Then
            Dim Info = item.GetType().GetProperty(Propriedade)
            Valor = If(Info Is Nothing, Nothing, Info.GetValue(item, Nothing))
        End If
        Dim Escolhido = If(Conversor_Booleano.Valor_Preenchido(Valor), Modelo_Verdadeiro, Modelo_Falso)
        If Escolhido IsNot Nothing Then Return Escolhido
        Return Modelo_Padrao(Valor)
    End Function

    Private Function Modelo_Padrao(Valor As Object) As DataTemplate
        Dim Caminho = If(String.IsNullOrEmpty(Propriedade), ".", Propriedade)
        Dim Elemento As FrameworkElementFactory
        If TypeOf Valor Is Boolean Then
            Elemento = New FrameworkElementFactory(GetType(CheckBox))
            Elemento.SetValue(UIElement.IsEnabledProperty, False)
            Elemento.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment.Center)
            Elemento.SetBinding(Primitives.ToggleButton.IsCheckedProperty, New Binding(Caminho) With {.Mode = BindingMode.OneWay})
        Else
            Elemento = New FrameworkElementFactory(GetType(TextBlock))
            Elemento.SetBinding(TextBlock.TextProperty, New Binding(Caminho) With {.Mode = BindingMode.OneWay, .Converter = New Conversor_Texto()})
        End If
        Dim Modelo As New DataTemplate With {.VisualTree = Elemento}
        Modelo.Seal()
        Return Modelo
    End Function

End Class

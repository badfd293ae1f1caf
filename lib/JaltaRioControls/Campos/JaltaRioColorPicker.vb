Imports System.Reflection

''' <summary>Escolha de cor: lista as cores com nome e guarda a escolhida em Cor_Selecionada.</summary>
Public Class JaltaRioColorPicker
    Inherits ComboBox

    Private _Atualizando As Boolean

    Public Sub New()
        ItemsSource = GetType(Colors).GetProperties(BindingFlags.Public Or BindingFlags.Static).Select(Function(p) CType(p.GetValue(Nothing, Nothing), Color)).Distinct().ToList()
        Dim Modelo As New DataTemplate(GetType(Color))
        Dim Amostra As New FrameworkElementFactory(GetType(Border))
        Amostra.SetValue(Border.WidthProperty, 60.0)
        Amostra.SetValue(Border.HeightProperty, 14.0)
        Amostra.SetBinding(Border.BackgroundProperty, New Binding() With {.Converter = New Conversor_Cor_Pincel()})
        Modelo.VisualTree = Amostra
        ItemTemplate = Modelo
    End Sub

    Public Shared ReadOnly Cor_SelecionadaProperty As DependencyProperty = DependencyProperty.Register("Cor_Selecionada", GetType(Color), GetType(JaltaRioColorPicker), New FrameworkPropertyMetadata(Colors.Transparent, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Cor_Mudou))

    Public Property Cor_Selecionada As Color
        Get
            Return CType(GetValue(Cor_SelecionadaProperty), Color)
        End Get
        Set(value As Color)
            SetValue(Cor_SelecionadaProperty, value)
        End Set
    End Property

    Private Shared Sub Cor_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Escolha As JaltaRioColorPicker = CType(d, JaltaRioColorPicker)
        If Escolha._Atualizando Then Return
        Dim Lista As List(Of Color) = CType(Escolha.ItemsSource, List(Of Color))
        If Not Lista.Contains(CType(e.NewValue, Color)) Then
            Lista.Add(CType(e.NewValue, Color))
            Escolha.Items.Refresh()
        End If
        Escolha.SelectedItem = e.NewValue
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        If SelectedItem Is Nothing Then Return
        _Atualizando = True
        Try
            Cor_Selecionada = CType(SelectedItem, Color)
        Finally
            _Atualizando = False
        End Try
    End Sub

    Private Class Conversor_Cor_Pincel
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            If TypeOf value Is Color Then Return New SolidColorBrush(CType(value, Color))
            Return Brushes.Transparent
        End Function
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function
    End Class

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class

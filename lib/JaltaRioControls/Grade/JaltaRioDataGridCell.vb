Imports System.Globalization

''' <summary>
''' A cell of the grids. Owns the routed event of the button columns (Coluna_Botao_Click, raised by the button and
''' bubbling to the grid and the screen) and the mask a cell's text can be shown through (Mascara_TextBlock, "00.00.000").
''' </summary>
Public Class JaltaRioDataGridCell
    Inherits DataGridCell

    Public Delegate Sub Coluna_Botao_ClickEventHandler(sender As Object, e As Botao_Clicado_EventArgs)

    Public Shared ReadOnly Coluna_Botao_ClickEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("Coluna_Botao_Click", RoutingStrategy.Bubble, GetType(Coluna_Botao_ClickEventHandler), GetType(JaltaRioDataGridCell))

    Public Custom Event Coluna_Botao_Click As Coluna_Botao_ClickEventHandler
        AddHandler(value As Coluna_Botao_ClickEventHandler)
            [AddHandler](Coluna_Botao_ClickEvent, value)
        End AddHandler
        RemoveHandler(value As Coluna_Botao_ClickEventHandler)
            [RemoveHandler](Coluna_Botao_ClickEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As Botao_Clicado_EventArgs)
            [RaiseEvent](e)
        End RaiseEvent
    End Event

    Public Shared ReadOnly Mascara_TextBlockProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Mascara_TextBlock", GetType(String), GetType(JaltaRioDataGridCell), New PropertyMetadata(Nothing, AddressOf Mascara_Alterada))

    Public Shared Function GetMascara_TextBlock(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(Mascara_TextBlockProperty))
    End Function

    Public Shared Sub SetMascara_TextBlock(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(Mascara_TextBlockProperty, Valor)
    End Sub

    ''' <summary>The text block's binding is passed through the mask, now and when the binding is set after the style.</summary>
    Private Shared Sub Mascara_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Texto = TryCast(d, TextBlock)
        If Texto Is Nothing Then Exit Sub
        Aplicar_Mascara(Texto)
        RemoveHandler Texto.Loaded, AddressOf Texto_Carregado
        AddHandler Texto.Loaded, AddressOf Texto_Carregado
    End Sub

    Private Shared Sub Texto_Carregado(sender As Object, e As RoutedEventArgs)
        Aplicar_Mascara(DirectCast(sender, TextBlock))
    End Sub

    Private Shared Sub Aplicar_Mascara(Texto As TextBlock)
        Dim Mascara = GetMascara_TextBlock(Texto)
        Dim Ligacao = BindingOperations.GetBinding(Texto, TextBlock.TextProperty)
        If String.IsNullOrEmpty(Mascara) OrElse Ligacao Is Nothing OrElse TypeOf Ligacao.Converter Is Conversor_Mascara Then Exit Sub
        Dim Mascarada As New Binding With {.Path = Ligacao.Path, .Mode = BindingMode.OneWay, .StringFormat = Ligacao.StringFormat,
                                           .Converter = New Conversor_Mascara(Mascara, Ligacao.Converter, Ligacao.ConverterParameter)}
        If Ligacao.ElementName IsNot Nothing Then Mascarada.ElementName = Ligacao.ElementName
        If Ligacao.RelativeSource IsNot Nothing Then Mascarada.RelativeSource = Ligacao.RelativeSource
        If Ligacao.Source IsNot Nothing Then Mascarada.Source = Ligacao.Source
        Texto.SetBinding(TextBlock.TextProperty, Mascarada)
    End Sub

    ''' <summary>Shows the value through the mask, after the binding's own converter.</summary>
    Private Class Conversor_Mascara
        Implements IValueConverter

        Private ReadOnly Mascara As String
        Private ReadOnly Anterior As IValueConverter
        Private ReadOnly Parametro As Object

        Public Sub New(Mascara As String, Anterior As IValueConverter, Parametro As Object)
            Me.Mascara = Mascara
            Me.Anterior = Anterior
            Me.Parametro = Parametro
        End Sub

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If Anterior IsNot Nothing Then value = Anterior.Convert(value, targetType, Parametro, culture)
            Return JaltaRioDataGrid_Regras.Aplicar_Mascara(JaltaRioDataGrid_Regras.Texto_Celula(value), Mascara)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function

    End Class

End Class

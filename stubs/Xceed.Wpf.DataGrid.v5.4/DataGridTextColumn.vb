Imports System.Windows.Controls.Primitives

' Stand-in for the DataGridTextColumn of the Xceed datagrid XAML namespace: a text column of a WPF grid whose header is
' styled by HeaderContainerStyle (a style written for the toolkit's DataGridColumnHeader or any header type).
Public Class DataGridTextColumn
    Inherits System.Windows.Controls.DataGridTextColumn

    Public Shared ReadOnly HeaderContainerStyleProperty As DependencyProperty = DependencyProperty.Register("HeaderContainerStyle", GetType(Style), GetType(DataGridTextColumn), New PropertyMetadata(Nothing, AddressOf HeaderContainerStyle_Alterado))

    Public Property HeaderContainerStyle As Style
        Get
            Return CType(GetValue(HeaderContainerStyleProperty), Style)
        End Get
        Set(value As Style)
            SetValue(HeaderContainerStyleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The grid's headers are DataGridColumnHeader; a style written for a type derived from it is carried over to
    ''' them setter by setter (WPF refuses a style whose target type is not the header's own type or a base of it).
    ''' </summary>
    Private Shared Sub HeaderContainerStyle_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Coluna = DirectCast(d, DataGridTextColumn)
        Dim Estilo = TryCast(e.NewValue, Style)
        If Estilo Is Nothing OrElse Estilo.TargetType Is Nothing OrElse Estilo.TargetType.IsAssignableFrom(GetType(DataGridColumnHeader)) Then
            Coluna.HeaderStyle = Estilo
            Exit Sub
        End If
        Dim Copia As New Style(GetType(DataGridColumnHeader))
        Copiar_Setters(Estilo, Copia)
        Coluna.HeaderStyle = Copia
    End Sub

    Private Shared Sub Copiar_Setters(Origem As Style, Destino As Style)
        If Origem.BasedOn IsNot Nothing Then Copiar_Setters(Origem.BasedOn, Destino)
        For Each Item In Origem.Setters
            Dim Ajuste = TryCast(Item, Setter)
            If Ajuste IsNot Nothing Then Destino.Setters.Add(New Setter(Ajuste.Property, Ajuste.Value, Ajuste.TargetName))
        Next
    End Sub

    ''' <summary>A copy of the column's binding with the given text format (the cells' display binding).</summary>
    Protected Function Ligacao_Formatada(Formato As String) As Binding
        Dim Original = TryCast(Binding, Binding)
        If Original Is Nothing Then Return Nothing
        Dim Copia As New Binding With {.Path = Original.Path, .Mode = Original.Mode, .Converter = Original.Converter,
                                       .ConverterParameter = Original.ConverterParameter, .UpdateSourceTrigger = Original.UpdateSourceTrigger,
                                       .StringFormat = Formato, .ConverterCulture = Globalization.CultureInfo.CurrentCulture,
                                       .TargetNullValue = Original.TargetNullValue, .FallbackValue = Original.FallbackValue}
        If Original.Source IsNot Nothing Then
            Copia.Source = Original.Source
        ElseIf Original.RelativeSource IsNot Nothing Then
            Copia.RelativeSource = Original.RelativeSource
        ElseIf Original.ElementName IsNot Nothing Then
            Copia.ElementName = Original.ElementName
        End If
        Return Copia
    End Function

End Class

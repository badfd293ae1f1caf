' Stand-in for the DataGridNumericColumn of the Xceed datagrid XAML namespace: a column that shows its bound number with
' DecimalDigits decimal places; DecimalDigits may be bound to a field of each row.
Public Class DataGridNumericColumn
    Inherits DataGridTextColumn

    Public Shared ReadOnly DecimalDigitsProperty As DependencyProperty = DependencyProperty.Register("DecimalDigits", GetType(Integer), GetType(DataGridNumericColumn), New PropertyMetadata(2))

    Public Property DecimalDigits As Integer
        Get
            Return CType(GetValue(DecimalDigitsProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(DecimalDigitsProperty, value)
        End Set
    End Property

    Protected Overrides Function GenerateElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Texto = DirectCast(MyBase.GenerateElement(cell, dataItem), TextBlock)
        Dim Valor = Ligacao_Formatada(Nothing)
        If Valor Is Nothing Then Return Texto
        Valor.Mode = BindingMode.OneWay

        ' A binding written on DecimalDigits is read against each row; otherwise the column's own value counts.
        Dim Casas As BindingBase = BindingOperations.GetBindingBase(Me, DecimalDigitsProperty)
        If Casas Is Nothing Then Casas = New Binding With {.Source = DecimalDigits}

        Dim Ligacao As New MultiBinding With {.Converter = New Formato_Numerico(), .Mode = BindingMode.OneWay}
        Ligacao.Bindings.Add(Valor)
        Ligacao.Bindings.Add(Casas)
        Texto.SetBinding(TextBlock.TextProperty, Ligacao)
        Texto.TextAlignment = TextAlignment.Right
        Return Texto
    End Function

End Class

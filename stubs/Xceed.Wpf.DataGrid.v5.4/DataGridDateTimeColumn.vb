' Stand-in for the DataGridDateTimeColumn of the Xceed datagrid XAML namespace: a column that shows its bound date in
' the short date format and edits it with a date picker.
Public Class DataGridDateTimeColumn
    Inherits DataGridTextColumn

    Protected Overrides Function GenerateElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Texto = DirectCast(MyBase.GenerateElement(cell, dataItem), TextBlock)
        Dim Ligacao = Ligacao_Formatada("d")
        If Ligacao IsNot Nothing Then
            Ligacao.Mode = BindingMode.OneWay
            Texto.SetBinding(TextBlock.TextProperty, Ligacao)
        End If
        Return Texto
    End Function

    Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Seletor As New DatePicker With {.BorderThickness = New Thickness(0)}
        Dim Ligacao = Ligacao_Formatada(Nothing)
        If Ligacao IsNot Nothing Then
            Ligacao.Mode = BindingMode.TwoWay
            Seletor.SetBinding(DatePicker.SelectedDateProperty, Ligacao)
        End If
        Return Seletor
    End Function

    Protected Overrides Function PrepareCellForEdit(editingElement As FrameworkElement, editingEventArgs As RoutedEventArgs) As Object
        editingElement.Focus()
        Return DirectCast(editingElement, DatePicker).SelectedDate
    End Function

End Class

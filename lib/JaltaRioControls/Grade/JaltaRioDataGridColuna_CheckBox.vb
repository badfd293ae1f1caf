''' <summary>A column of yes/no values shown as check boxes that the user ticks in place.</summary>
Public Class JaltaRioDataGridColuna_CheckBox
    Inherits JaltaRioDataGridColumn

    Protected Overrides Function Gerar_Elemento(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Caixa As New CheckBox With {.HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center,
                                        .IsHitTestVisible = Not IsReadOnly, .Focusable = Not IsReadOnly}
        If ElementStyle IsNot Nothing Then Caixa.Style = ElementStyle
        If Binding IsNot Nothing Then BindingOperations.SetBinding(Caixa, Primitives.ToggleButton.IsCheckedProperty, Binding)
        Return Caixa
    End Function

    Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Return GenerateElement(cell, dataItem)
    End Function

    Protected Overrides Function PrepareCellForEdit(editingElement As FrameworkElement, editingEventArgs As RoutedEventArgs) As Object
        Dim Caixa = TryCast(editingElement, CheckBox)
        Return If(Caixa Is Nothing, Nothing, Caixa.IsChecked)
    End Function

End Class

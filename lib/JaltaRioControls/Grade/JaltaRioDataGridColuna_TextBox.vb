''' <summary>
''' A column whose cells are text boxes typed in place; its Binding names the member of the row
''' ("Quantidade"), and Editavel False or Modo "Travar" lock it.
''' </summary>
Public Class JaltaRioDataGridColuna_TextBox
    Inherits JaltaRioDataGridColumn

    ''' <summary>The member of the row the text box edits.</summary>
    Public Shadows Property Binding As String
        Get
            Dim Ligacao = TryCast(MyBase.Binding, Binding)
            Return If(Ligacao Is Nothing OrElse Ligacao.Path Is Nothing, Nothing, Ligacao.Path.Path)
        End Get
        Set(value As String)
            MyBase.Binding = If(String.IsNullOrEmpty(value), Nothing, New Binding(value) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.LostFocus})
        End Set
    End Property

    Protected Overrides Function Gerar_Elemento(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Caixa As New TextBox With {.IsReadOnly = IsReadOnly, .Padding = Padding, .TextAlignment = Alinhamento_Texto(), .MaxLength = MaxLength}
        Aplicar_Fonte(Caixa)
        If ElementStyle IsNot Nothing Then Caixa.Style = ElementStyle
        If MyBase.Binding IsNot Nothing Then BindingOperations.SetBinding(Caixa, TextBox.TextProperty, MyBase.Binding)
        Return Caixa
    End Function

    Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Return GenerateElement(cell, dataItem)
    End Function

End Class

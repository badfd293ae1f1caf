''' <summary>
''' The label of a filter field. Alerta is a warning about the field: when it is not empty the label
''' shows it as its tooltip.
''' </summary>
Public Class TextBlock_Label
    Inherits TextBlock

    Public Shared ReadOnly AlertaProperty As DependencyProperty =
        DependencyProperty.Register("Alerta", GetType(String), GetType(TextBlock_Label), New PropertyMetadata("", AddressOf Alerta_Alterado))

    Public Property Alerta As String
        Get
            Return CStr(GetValue(AlertaProperty))
        End Get
        Set(value As String)
            SetValue(AlertaProperty, value)
        End Set
    End Property

    Private Shared Sub Alerta_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Rotulo = DirectCast(d, TextBlock_Label)
        Rotulo.ToolTip = If(String.IsNullOrEmpty(CStr(e.NewValue)), Nothing, e.NewValue)
    End Sub

End Class

Imports System.Windows.Shapes

''' <summary>
''' The round mark of an employee's presence beside his photo: green while Status is set (he is present), grey when
''' not.
''' </summary>
Public Class Ellipse_Presenca
    Inherits ContentControl

    Private ReadOnly _Ellipse As New Ellipse With {.Stroke = Brushes.White, .StrokeThickness = 1}

    Public Shared ReadOnly StatusProperty As DependencyProperty = DependencyProperty.Register("Status", GetType(Boolean), GetType(Ellipse_Presenca), New PropertyMetadata(False, AddressOf Status_Mudou))

    Public Sub New()
        Content = _Ellipse
        Atualizar_Cor()
    End Sub

    Public Property Status As Boolean
        Get
            Return CBool(GetValue(StatusProperty))
        End Get
        Set(value As Boolean)
            SetValue(StatusProperty, value)
        End Set
    End Property

    Private Shared Sub Status_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, Ellipse_Presenca).Atualizar_Cor()
    End Sub

    Private Sub Atualizar_Cor()
        _Ellipse.Fill = If(Status, Brushes.LimeGreen, Brushes.Gray)
    End Sub

End Class

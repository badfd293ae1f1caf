Imports System.Globalization
Imports System.Windows.Input

' Stand-in for Xceed.Wpf.Toolkit.DateTimePicker (Xceed WPF Toolkit): a box where a date and time is typed; Value (empty
' when the box is cleared) follows what was typed once it is confirmed (Enter or leaving the box), the Up and Down keys
' move it a day, and a text that is no date puts the last value back.
Public Class DateTimePicker
    Inherits TextBox

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(DateTime?), GetType(DateTimePicker),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Value_Alterado))

    Public Property Value As DateTime?
        Get
            Return CType(GetValue(ValueProperty), DateTime?)
        End Get
        Set(value As DateTime?)
            SetValue(ValueProperty, value)
        End Set
    End Property

    ''' <summary>The text the value is shown in: the culture's short date and short time.</summary>
    Public ReadOnly Property Formato As String
        Get
            Dim Cultura = CultureInfo.CurrentCulture.DateTimeFormat
            Return Cultura.ShortDatePattern & " " & Cultura.ShortTimePattern
        End Get
    End Property

    Private Shared Sub Value_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, DateTimePicker).Exibir_Valor()
    End Sub

    Private Sub Exibir_Valor()
        Text = If(Value.HasValue, Value.Value.ToString(Formato, CultureInfo.CurrentCulture), "")
    End Sub

    Private Sub Confirmar_Texto()
        Dim Data As DateTime
        If String.IsNullOrWhiteSpace(Text) Then
            Value = Nothing
        ElseIf DateTime.TryParse(Text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, Data) Then
            Value = Data
        End If
        Exibir_Valor()
    End Sub

    Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
        Confirmar_Texto()
        MyBase.OnLostKeyboardFocus(e)
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
        Select Case e.Key
            Case Key.Enter
                Confirmar_Texto()
            Case Key.Up, Key.Down
                Confirmar_Texto()
                Value = If(Value, DateTime.Today).AddDays(If(e.Key = Key.Up, 1, -1))
                e.Handled = True
        End Select
        MyBase.OnPreviewKeyDown(e)
    End Sub

End Class

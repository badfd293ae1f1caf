''' <summary>
''' Turns a bound value into a Visibility: Nothing and numeric zero collapse the element, every
''' other value shows it, and ConvertBack returns Nothing.
''' </summary>
Public Class Converter_Numero_Zero_Nothing_Collapsed
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return System.Windows.Visibility.Collapsed
        ElseIf IsNumeric(value) = True AndAlso value = 0 Then
            Return System.Windows.Visibility.Collapsed
        Else
            Return System.Windows.Visibility.Visible
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

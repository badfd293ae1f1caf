' Multi-value converter that shows an element only when the first value is True and the second is
' False. Any other case gives Collapsed, including null input, a count other than two or a
' non-Boolean value. ConvertBack returns Nothing, so only one-way bindings are supported.
Imports System.Windows.Data

Public Class Converter_Exibe_CheckBox_Opcional
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        If values Is Nothing OrElse values.Count <> 2 OrElse Not TypeOf values(0) Is Boolean OrElse Not TypeOf values(1) Is Boolean Then
            Return Windows.Visibility.Collapsed
        End If

        If DirectCast(values(0), Boolean) Then
            If DirectCast(values(1), Boolean) Then
                Return Windows.Visibility.Collapsed
            Else
                Return Windows.Visibility.Visible
            End If
        Else
            Return Windows.Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

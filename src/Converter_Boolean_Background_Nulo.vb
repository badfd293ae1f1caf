' WPF value converter that turns a Boolean into a background brush. True gives a transparent
' SolidColorBrush, while False or Nothing gives Nothing.
Imports System.Windows.Data
Imports System.Windows.Media

Friend Class Converter_Boolean_Background_Nulo
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then Return Nothing
        ' DirectCast throws InvalidCastException for any non-Nothing value that is not a Boolean.
        If DirectCast(value, Boolean) Then
            Return New System.Windows.Media.SolidColorBrush(Colors.Transparent)
        Else
            Return Nothing
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Always returns Nothing, so the converter only works one way.
        Return Nothing
    End Function
End Class

Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Shows a zero number as an empty text, and reads an empty text back as zero.
''' </summary>
Public Class Converter_Zero_Branco
    Implements IValueConverter

    Public Overridable Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then Return ""
        If IsNumeric(value) AndAlso CDec(value) = 0 Then Return ""
        Return value.ToString()
    End Function

    Public Overridable Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim Texto = If(value, "").ToString().Trim()
        If Texto = "" OrElse Not IsNumeric(Texto) Then Texto = "0"
        Dim Tipo = If(Nullable.GetUnderlyingType(If(targetType, GetType(Decimal))), If(targetType, GetType(Decimal)))
        If Tipo Is GetType(Object) OrElse Tipo Is GetType(String) Then Return CDec(Texto)
        Return System.Convert.ChangeType(CDec(Texto), Tipo, culture)
    End Function

End Class

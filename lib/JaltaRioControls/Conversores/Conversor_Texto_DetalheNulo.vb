Imports System.Globalization
Imports System.Windows.Data

Namespace Conversores

    ''' <summary>
    ''' The text of a field whose value may be missing: no value shows an empty text, and an empty text is read back as
    ''' no value; a value goes through Converters in order (and back in the reverse order).
    ''' </summary>
    Public Class Conversor_Texto_DetalheNulo
        Implements IValueConverter

        Public ReadOnly Property Converters As New List(Of IValueConverter)

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing OrElse value Is DBNull.Value Then Return ""
            For Each Conversor In Converters
                value = Conversor.Convert(value, targetType, parameter, culture)
            Next
            Return value
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If value Is Nothing OrElse value.ToString().Trim() = "" Then Return Nothing
            For i = Converters.Count - 1 To 0 Step -1
                value = Converters(i).ConvertBack(value, targetType, parameter, culture)
            Next
            Return value
        End Function

    End Class

End Namespace

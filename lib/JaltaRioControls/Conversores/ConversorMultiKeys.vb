Imports System.Globalization
Imports System.Windows.Data

Namespace Conversores

    ''' <summary>
    ''' True when the value is one of the keys given as parameter (separated by commas), as a button is checked when the
    ''' text's alignment is the one it sets (ConverterParameter=Left).
    ''' </summary>
    Public Class ConversorMultiKeys
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing OrElse parameter Is Nothing Then Return False
            Dim Texto = value.ToString()
            Return parameter.ToString().Split(","c).Any(Function(Chave) String.Equals(Chave.Trim(), Texto, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function

    End Class

End Namespace

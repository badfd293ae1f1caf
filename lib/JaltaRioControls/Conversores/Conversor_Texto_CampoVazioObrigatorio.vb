Imports System.Globalization
Imports System.Windows.Data

Namespace Conversores

    ''' <summary>True when a required field is empty (no value or a blank text), to mark it.</summary>
    Public Class Conversor_Texto_CampoVazioObrigatorio
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return value Is Nothing OrElse value Is DBNull.Value OrElse value.ToString().Trim() = ""
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function

    End Class

End Namespace

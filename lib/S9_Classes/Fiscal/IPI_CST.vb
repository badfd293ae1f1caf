Imports System.Globalization
Imports System.Windows.Data

Namespace Global.S9_Cadastros.Converters

    ''' <summary>
    ''' The IPI tax situation (CST) of a row as the list of situations carries it: a two-digit code ("0" or 50 becomes
    ''' "00" or "50"); an empty value stays empty. Back, the code chosen.
    ''' </summary>
    Public Class IPI_CST
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing Then Return Nothing
            Dim Texto As String = value.ToString().Trim()
            If Texto = "" Then Return Nothing
            Dim Numero As Integer
            If Integer.TryParse(Texto, Numero) AndAlso Numero >= 0 AndAlso Numero < 100 Then Return Numero.ToString("00")
            Return Texto
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If value Is Nothing Then Return ""
            Return value.ToString()
        End Function

    End Class

End Namespace

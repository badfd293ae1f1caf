Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' A yes/no kept as text ("S" or "N", as the tables keep their flags) shown as a check: "S" (or "True", "1") is
''' checked; a check is written back as "S" and an empty one as "N".
''' </summary>
Public Class StringToBool
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then Return False
        If TypeOf value Is Boolean Then Return value
        Dim Texto = value.ToString().Trim().ToUpperInvariant()
        Return Texto = "S" OrElse Texto = "TRUE" OrElse Texto = "1"
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return If(TypeOf value Is Boolean AndAlso CBool(value), "S", "N")
    End Function

End Class

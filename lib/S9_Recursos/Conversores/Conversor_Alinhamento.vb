Imports System.Globalization

''' <summary>
''' Alinha números e datas à direita e os demais valores à esquerda.
''' </summary>
Public Class Conversor_Alinhamento
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing AndAlso Not TypeOf value Is String AndAlso (IsNumeric(value) OrElse TypeOf value Is Date) Then Return HorizontalAlignment.Right
        Return HorizontalAlignment.Left
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class

' Turns a bound value into True when it is set and False when it is Nothing, for one-way bindings.
Imports System.Globalization
Imports System.Windows.Data

Public Class Converter_Compara_Imagem_Carregada
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value IsNot Nothing
    End Function


    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Reverse conversion ignores its input and always returns False.
        Return False
    End Function

End Class

' Picks a text colour string from the sign of a decimal movement value, with one colour each for
' zero, positive and negative. ConvertBack returns Nothing, so bindings can only use it from
' source to target.
Imports System.Windows.Data
Imports System.Windows
Imports S9_Classes

Public Class Converter_Valor_Identificacao_Cor_Letra
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        Dim Valor_Movimento As Decimal

        ' The implicit conversion turns Nothing into 0, which gets the zero colour; a value that
        ' cannot convert to Decimal throws here.
        Valor_Movimento = value

        Dim Cor_Letra_Retornar As String = "#000000"

        If Valor_Movimento = 0 Then
            Cor_Letra_Retornar = "#FF004D93"
        ElseIf Valor_Movimento > 0 Then
            Cor_Letra_Retornar = "#FF005E17"
        ElseIf Valor_Movimento < 0 Then
            Cor_Letra_Retornar = "#FF742323"
        End If

        Return Cor_Letra_Retornar

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

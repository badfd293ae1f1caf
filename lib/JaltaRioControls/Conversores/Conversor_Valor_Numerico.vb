Imports System.Globalization

''' <summary>
''' The value a screen gives a numeric field (its Value, Valor_Salvar or Binding_Chave, typed Object: an Integer count, a
''' Long key, a text) shown as the field's Valor (Decimal): WPF reads an Object only by the Decimal's own converter, which
''' takes no Integer, so a count of 1 showed 0,00. What is typed goes back as it is (Value gives it the screen's type).
''' </summary>
Public Class Conversor_Valor_Numerico
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Numero As Decimal
        If TypeOf value Is String Then Return If(Regras_Numericas.Tentar_Converter(CStr(value), Numero, culture), Numero, DependencyProperty.UnsetValue)
        Try
            Return System.Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            Return DependencyProperty.UnsetValue
        End Try
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function

End Class

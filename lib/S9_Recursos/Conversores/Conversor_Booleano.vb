Imports System.Globalization

''' <summary>
''' Converte um valor em Boolean: verdadeiro quando o valor está preenchido (True, número diferente de zero,
''' texto não vazio, objeto presente). Inverter troca o resultado (ex.: "não", "em branco").
''' </summary>
Public Class Conversor_Booleano
    Implements IValueConverter

    Public Property Inverter As Boolean

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return Valor_Preenchido(value) Xor Inverter
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If TypeOf value Is Boolean Then Return CBool(value) Xor Inverter
        Return Binding.DoNothing
    End Function

    ''' <summary>True, número diferente de zero, texto com algo além de espaços ou objeto presente.</summary>
    Public Shared Function Valor_Preenchido(Valor As Object) As Boolean
        If Valor Is Nothing OrElse Valor Is DBNull.Value Then Return False
        If TypeOf Valor Is Boolean Then Return CBool(Valor)
        If TypeOf Valor Is String Then Return Not String.IsNullOrWhiteSpace(CStr(Valor))
        If TypeOf Valor Is Visibility Then Return CType(Valor, Visibility) = Visibility.Visible
        If TypeOf Valor Is [Enum] Then Return System.Convert.ToInt64(Valor) <> 0
        If TypeOf Valor Is IConvertible AndAlso IsNumeric(Valor) Then Return System.Convert.ToDecimal(Valor) <> 0D
        If TypeOf Valor Is ICollection Then Return DirectCast(Valor, ICollection).Count > 0
        Return True
    End Function

End Class

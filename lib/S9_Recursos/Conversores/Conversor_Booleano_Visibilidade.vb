Imports System.Globalization

''' <summary>
''' Mostra o elemento quando o valor está preenchido (ver Conversor_Booleano.Valor_Preenchido) e o esconde
''' (Oculto: Collapsed ou Hidden) quando não; Inverter troca os dois casos.
''' </summary>
Public Class Conversor_Booleano_Visibilidade
    Implements IValueConverter

    Public Property Inverter As Boolean

    Public Property Oculto As Visibility = Visibility.Collapsed

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(Conversor_Booleano.Valor_Preenchido(value) Xor Inverter, Visibility.Visible, Oculto)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If TypeOf value Is Visibility Then Return (CType(value, Visibility) = Visibility.Visible) Xor Inverter
        Return Binding.DoNothing
    End Function

End Class

Imports System.Globalization

''' <summary>
''' Conversor entre o valor de um campo de lista (JaltaRioTextBox.Valor) e o dado ligado: o campo mostra o
''' texto do valor; um campo vazio devolve Nothing à origem.
''' </summary>
Public Class ValueConverter_Controle_Lista
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If value Is Nothing Then Return Nothing
        If TypeOf value Is String AndAlso String.IsNullOrWhiteSpace(CStr(value)) Then Return Nothing
        Return value
    End Function

End Class

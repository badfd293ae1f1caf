Imports System.Globalization
Imports System.Windows.Markup

''' <summary>Divides the bound number by the number given as parameter, written the Brazilian way ('1,9' is 1.9):
''' a screen's width is the screen's width divided by it. Used in markup as {ideal:Div_Num_Converter}.</summary>
Public Class Div_Num_Converter
    Inherits MarkupExtension
    Implements IValueConverter

    Private Shared ReadOnly Cultura_Parametro As New CultureInfo("pt-BR")

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing OrElse parameter Is Nothing Then Return value
        Dim Divisor As Double = System.Convert.ToDouble(parameter, Cultura_Parametro)
        If Divisor = 0 Then Return value
        Return System.Convert.ToDouble(value, culture) / Divisor
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If value Is Nothing OrElse parameter Is Nothing Then Return value
        Return System.Convert.ToDouble(value, culture) * System.Convert.ToDouble(parameter, Cultura_Parametro)
    End Function
End Class

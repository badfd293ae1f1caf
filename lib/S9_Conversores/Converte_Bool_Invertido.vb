Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>Gives the opposite of a Boolean (a field enabled while another is not), both ways.</summary>
Public Class Converte_Bool_Invertido
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Boolean Then Return Not CBool(value)
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Convert(value, targetType, parameter, culture)
    End Function
End Class

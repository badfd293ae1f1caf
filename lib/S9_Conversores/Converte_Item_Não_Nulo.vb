Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>True when the bound item exists (is not Nothing nor an empty text).</summary>
Public Class Converte_Item_Não_Nulo
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        If TypeOf value Is String Then Return CStr(value) <> ""
        Return True
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

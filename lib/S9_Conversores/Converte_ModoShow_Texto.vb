Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' The show mode of a lookup field as the text of the member it shows: a Boolean "show the code"
''' gives "Codigo" (True) or "Nome" (False); a mode given as text or enum gives its name.
''' </summary>
Public Class Converte_ModoShow_Texto
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        If TypeOf value Is Boolean Then Return If(CBool(value), "Codigo", "Nome")
        Return value.ToString()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If targetType Is GetType(Boolean) OrElse targetType Is GetType(Boolean?) Then Return String.Equals(TryCast(value, String), "Codigo", StringComparison.OrdinalIgnoreCase)
        Return value
    End Function
End Class

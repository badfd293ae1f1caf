Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' A property of an enumerator's type chosen in a list of numbered entries (Item_Lista, whose Codigo is the member's
''' number): the member is shown as its number and the number chosen is written back as the member.
''' </summary>
Public Class Converte_Codigo_Enumerador
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is [Enum] Then Return System.Convert.ToInt32(value, CultureInfo.InvariantCulture)
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim Tipo = If(Nullable.GetUnderlyingType(targetType), targetType)
        If value Is Nothing Then Return Binding.DoNothing
        If Tipo Is Nothing OrElse Not Tipo.IsEnum Then Return value
        Return [Enum].ToObject(Tipo, System.Convert.ToInt32(value, CultureInfo.InvariantCulture))
    End Function

End Class

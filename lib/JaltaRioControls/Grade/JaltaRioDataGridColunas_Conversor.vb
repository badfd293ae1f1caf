Imports System.ComponentModel
Imports System.Globalization

''' <summary>Turns a column list written as text in the markup into grid columns.</summary>
Public Class JaltaRioDataGridColunas_Conversor
    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        If TypeOf value Is String Then Return JaltaRioDataGridColunas.Ler_Texto(CStr(value))
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

End Class

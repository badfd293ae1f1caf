Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' A date as Brazilian text (dd/MM/yyyy) for the date fields, and the typed text back to a date
''' (Nothing when blank or not a date).
''' </summary>
Public Class Converte_Data_Brasil_Texto
    Inherits MarkupExtension
    Implements IValueConverter

    Private Shared ReadOnly Cultura_Brasil As New CultureInfo("pt-BR")

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date Then Return CDate(value).ToString("dd/MM/yyyy", Cultura_Brasil)
        If TypeOf value Is DateTimeOffset Then Return CType(value, DateTimeOffset).Date.ToString("dd/MM/yyyy", Cultura_Brasil)
        Return ""
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim Texto = If(value Is Nothing, "", value.ToString().Trim())
        Dim Data As Date
        If Texto <> "" AndAlso Date.TryParse(Texto, Cultura_Brasil, DateTimeStyles.None, Data) Then Return Data
        Return Nothing
    End Function
End Class

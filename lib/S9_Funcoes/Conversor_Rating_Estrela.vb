Imports System.Globalization
Imports System.Windows.Data

''' <summary>A rating as the list of its stars: a number N gives N items (1..N) for the star template; a list passes as is.</summary>
Public Class Conversor_Rating_Estrela
    Implements IValueConverter

    Public Shared ReadOnly Property Instancia As New Conversor_Rating_Estrela

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then Return New List(Of Integer)
        If TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String Then Return value
        If Not IsNumeric(value) Then Return New List(Of Integer)
        Return Enumerable.Range(1, Math.Max(0, Math.Min(CInt(value), 10))).ToList()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' A size that may be empty (Nothing, NaN) as a usable number. The parameter "MAX/-50" treats an empty value as no
''' limit (infinity) and adds -50 to a real one; without parameter an empty value gives 0.
''' </summary>
Public Class ConverteNulosDouble
    Implements IValueConverter

    Public Shared ReadOnly Property Instance As New ConverteNulosDouble

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return Converter(value, Convert_Parametro(parameter))
    End Function

    Private Shared Function Convert_Parametro(parameter As Object) As String
        Return If(parameter Is Nothing, "", parameter.ToString())
    End Function

    Public Shared Function Converter(Valor As Object, Parametro As String) As Double
        Dim Partes As String() = Parametro.Split("/"c)
        Dim Sem_Limite As Boolean = Partes(0).Trim().ToUpperInvariant() = "MAX"
        Dim Ajuste As Double = 0
        If Partes.Length > 1 Then Double.TryParse(Partes(1), NumberStyles.Any, CultureInfo.InvariantCulture, Ajuste)
        Dim Numero As Double
        If Valor Is Nothing OrElse Not IsNumeric(Valor) Then Return If(Sem_Limite, Double.PositiveInfinity, 0)
        Numero = CDbl(Valor)
        If Double.IsNaN(Numero) OrElse Double.IsInfinity(Numero) Then Return If(Sem_Limite, Double.PositiveInfinity, 0)
        Return Math.Max(0, Numero + Ajuste)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

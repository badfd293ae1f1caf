Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>How a picture fills its frame: a picture larger than the size given as parameter (pixels) is shrunk
''' to fit (Uniform); a smaller one keeps its size (None).</summary>
Public Class Converter_Tamanho_Stretch
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Imagem As ImageSource = TryCast(value, ImageSource)
        Dim Limite As Double = 0
        If parameter IsNot Nothing AndAlso IsNumeric(parameter) Then Limite = CDbl(parameter)
        If Imagem Is Nothing OrElse Limite <= 0 Then Return Stretch.Uniform
        Return If(Imagem.Width > Limite OrElse Imagem.Height > Limite, Stretch.Uniform, Stretch.None)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

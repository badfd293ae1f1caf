Imports System.Globalization

''' <summary>
''' Retângulo de recorte quadrado a partir de uma largura, somada ao parâmetro (ex.: -15 recorta a borda).
''' </summary>
Public Class Conversor_Retangulo
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Largura As Double = 0
        If value IsNot Nothing AndAlso IsNumeric(value) Then Largura = System.Convert.ToDouble(value, CultureInfo.InvariantCulture)
        Dim Ajuste As Double = 0
        If parameter IsNot Nothing AndAlso Double.TryParse(parameter.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, Ajuste) Then Largura += Ajuste
        If Double.IsNaN(Largura) OrElse Largura < 0 Then Largura = 0
        Return New Rect(0, 0, Largura, Largura)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class

Imports System.Globalization

''' <summary>
''' Pinta um fundo conforme o valor: Cor_Verdadeiro quando preenchido (com vários valores, quando algum está
''' preenchido), Cor_Falso quando não.
''' </summary>
Public Class Conversor_Cor
    Implements IValueConverter, IMultiValueConverter

    Public Property Cor_Verdadeiro As Brush = New SolidColorBrush(Color.FromRgb(&HFF, &HF9, &HC4))

    Public Property Cor_Falso As Brush = Brushes.Transparent

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(Conversor_Booleano.Valor_Preenchido(value), Cor_Verdadeiro, Cor_Falso)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Return If(values IsNot Nothing AndAlso values.Any(Function(V) Conversor_Booleano.Valor_Preenchido(V)), Cor_Verdadeiro, Cor_Falso)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

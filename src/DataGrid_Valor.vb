Imports System.Globalization

''' <summary>
''' The share, in per cent, of a row's value in the total of the rows of its grid (the "%" column of the card batch's
''' list, MinhaListaV2View): the values are the row and the grid's rows; the parameter names the value's property.
''' </summary>
Public Class DataGrid_Valor
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim Linhas = TryCast(values(1), IEnumerable)
        Dim Propriedade = CStr(parameter)
        Dim Tem_Valor = Function(Linha As Object) Linha IsNot Nothing AndAlso Linha.GetType().GetProperty(Propriedade) IsNot Nothing
        If Linhas Is Nothing OrElse Not Tem_Valor(values(0)) Then Return ""
        Dim Valor = Function(Linha As Object) CDec(If(Linha.GetType().GetProperty(Propriedade).GetValue(Linha), 0D))
        Dim Total = Linhas.Cast(Of Object)().Where(Tem_Valor).Sum(Valor)
        If Total = 0D Then Return ""
        Return (Valor(values(0)) * 100D / Total).ToString("N2", culture) & "%"
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

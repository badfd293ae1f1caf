Imports System.Globalization

''' <summary>
''' Mostra um item de enumerador pelo nome, com espaços no lugar dos sublinhados, e volta do texto ao item; uma lista
''' de itens (a origem de uma caixa de escolha) vira a lista dos seus nomes.
''' </summary>
Public Class Conversor_Enumerador
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then Return ""
        If TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String Then Return CType(value, IEnumerable).Cast(Of Object)().Select(Function(Item) Convert(Item, GetType(String), parameter, culture)).ToList()
        Return value.ToString().Replace("_", " ")
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim Tipo = If(Nullable.GetUnderlyingType(targetType), targetType)
        If value Is Nothing OrElse Tipo Is Nothing OrElse Not Tipo.IsEnum Then Return value
        Dim Nome = value.ToString().Trim().Replace(" ", "_")
        If String.IsNullOrEmpty(Nome) Then Return Binding.DoNothing
        Return [Enum].Parse(Tipo, Nome, True)
    End Function

End Class

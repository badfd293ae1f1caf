Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' The kind of price of a price table as the lists show it: the names the price table register offers (Atacado,
''' Varejo, Ambos); a kind kept as the position of that choice (0, 1, 2) is shown by its name, any other as it is.
''' </summary>
Public Class Converter_Nome_Tabela_Preco
    Implements IValueConverter

    Private Shared ReadOnly Nomes As String() = {"Atacado", "Varejo", "Ambos"}

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Texto = If(value Is Nothing, "", value.ToString().Trim())
        Dim Posicao As Integer
        If Integer.TryParse(Texto, Posicao) AndAlso Posicao >= 0 AndAlso Posicao < Nomes.Length Then Return Nomes(Posicao)
        Return Texto
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class

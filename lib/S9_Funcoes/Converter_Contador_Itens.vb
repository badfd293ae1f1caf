Imports System.Globalization
Imports System.Windows.Data

Namespace Global.S9_Converters
    ''' <summary>A list's count as the footer text: "Nenhum item", "1 item", "N itens".</summary>
    Public Class Converter_Contador_Itens
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim Quantidade As Integer = 0
            If value IsNot Nothing AndAlso IsNumeric(value) Then Quantidade = CInt(value)
            Return Texto_Contador(Quantidade)
        End Function

        Public Shared Function Texto_Contador(Quantidade As Integer) As String
            If Quantidade <= 0 Then Return "Nenhum item"
            If Quantidade = 1 Then Return "1 item"
            Return Quantidade.ToString("N0", New CultureInfo("pt-BR")) & " itens"
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function
    End Class
End Namespace

Imports System.Globalization
Imports System.Windows.Data

''' <summary>The date held by a field that may be a plain date or a sub-table detail (its Valor_Detalhe), for display.</summary>
Public Class Conversor_Data_Acessar_Detalhes_Sub_Tabela
    Implements IValueConverter

    Public Shared ReadOnly Property Instancia As New Conversor_Data_Acessar_Detalhes_Sub_Tabela

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing OrElse TypeOf value Is Date Then Return value
        Dim Propriedade = value.GetType().GetProperty("Valor_Detalhe")
        If Propriedade IsNot Nothing Then Return Propriedade.GetValue(value)
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

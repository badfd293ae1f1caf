Imports System.Globalization
Imports System.Windows.Data

Namespace Conversores.Resolver_Conversores

    ''' <summary>Which text the payment-plan grid shows for a code (the parameter of Conversor, written in the markup as
    ''' Resolver_Conversores.Tipos.*).</summary>
    Public Enum Tipos
        Tipo_Data_Percentual
        Tipo_Percentual
        Tipo_Respostas_Nao_Usa
    End Enum

    ''' <summary>
    ''' Shows the codes of the payment-plan grid as text; the parameter (Tipos) says which: interval type ("M" months,
    ''' "D" days, "V" fixed due dates), percentage, or a quantity where 0 means "Não usa". Without a Tipos parameter
    ''' the value goes as it is.
    ''' </summary>
    Public Class Conversor
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If Not TypeOf parameter Is Tipos Then Return value
            Return Resolver(value, DirectCast(parameter, Tipos))
        End Function

        Public Shared Function Resolver(Valor As Object, Tipo As Tipos) As String
            If Valor Is Nothing Then Return ""
            Select Case Tipo
                Case Tipos.Tipo_Data_Percentual
                    Select Case Valor.ToString().Trim().ToUpperInvariant()
                        Case "M" : Return "Meses"
                        Case "D" : Return "Dias"
                        Case "V" : Return "Vencimentos Fixos"
                        Case "P" : Return "Percentual"
                    End Select
                Case Tipos.Tipo_Percentual
                    If IsNumeric(Valor) Then Return CDbl(Valor).ToString("N2", New CultureInfo("pt-BR")) & " %"
                Case Tipos.Tipo_Respostas_Nao_Usa
                    If IsNumeric(Valor) AndAlso CDbl(Valor) = 0 Then Return "Não usa"
            End Select
            Return Valor.ToString()
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function
    End Class
End Namespace

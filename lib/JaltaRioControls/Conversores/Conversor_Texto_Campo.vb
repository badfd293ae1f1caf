Imports System.Globalization
Imports System.Windows.Data

Namespace Conversores

    ''' <summary>
    ''' The value of a field as the text of its box, and the text typed back as the field's type (an empty text is no
    ''' value; a text that is not of the field's type leaves the field as it was). Nome_Operacao "ValorEspecificoDireita"
    ''' shows only the part at the right of a "code - name" text.
    ''' </summary>
    Public Class Conversor_Texto_Campo
        Implements IValueConverter

        Public Const Valor_Especifico_Direita As String = "ValorEspecificoDireita"

        Public Property Nome_Operacao As String = ""

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing OrElse value Is DBNull.Value Then Return ""
            Dim Texto = System.Convert.ToString(value, culture)
            If Nome_Operacao = Valor_Especifico_Direita AndAlso Texto.Contains(" - ") Then Return Texto.Substring(Texto.LastIndexOf(" - ") + 3)
            Return Texto
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim Texto = If(value, "").ToString().Trim()
            Dim Tipo = If(Nullable.GetUnderlyingType(targetType), targetType)
            If Tipo Is GetType(String) OrElse Tipo Is GetType(Object) Then Return Texto
            If Texto = "" Then Return Nothing
            Try
                Return System.Convert.ChangeType(Texto, Tipo, culture)
            Catch ex As FormatException
                Return Binding.DoNothing
            End Try
        End Function

    End Class

End Namespace

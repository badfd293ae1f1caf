' Converts a credit or debit enum value into a hex colour string, so WPF bindings can colour text
' by entry type.
Imports S9_Ambiente.Enumerador

Public Class Converter_Acao_Cor_Letra
    Implements System.Windows.Data.IValueConverter

    Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' A bound value of any other type makes this cast throw.
        Dim ColunaTexto As Financeiro.Credito_Debito = DirectCast(value, Financeiro.Credito_Debito)

        ' Any value other than Credito or Debito keeps this black default.
        Dim Texto As String = "#000000"

        If ColunaTexto = Financeiro.Credito_Debito.Credito Then
            Texto = "#FF005E17"
        ElseIf ColunaTexto = Financeiro.Credito_Debito.Debito Then
            Texto = "#FF742323"
        End If

        Return Texto
    End Function

    Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        ' Works one way only, so edits never flow back to the source.
        Return Nothing
    End Function

End Class

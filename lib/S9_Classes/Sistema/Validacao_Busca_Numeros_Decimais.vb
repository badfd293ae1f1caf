Imports System.Globalization
Imports System.Windows.Controls

''' <summary>Validation rule of a search field typed as a value: blank, or a decimal number.</summary>
Public Class Validacao_Busca_Numeros_Decimais
    Inherits ValidationRule

    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        Dim Texto = Convert.ToString(value).Trim()
        Dim Numero As Decimal
        If Texto = "" OrElse Decimal.TryParse(Texto, NumberStyles.Number, cultureInfo, Numero) Then Return ValidationResult.ValidResult
        Return New ValidationResult(False, "Informe um valor numérico.")
    End Function

End Class

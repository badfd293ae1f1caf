Imports System.Globalization
Imports System.Windows.Controls

''' <summary>Validation rule of a search field typed as a code: blank, or a whole number.</summary>
Public Class Validacao_Busca_Codigo_Numeros_Inteiros
    Inherits ValidationRule

    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        Dim Texto = Convert.ToString(value).Trim()
        Dim Numero As Long
        If Texto = "" OrElse Long.TryParse(Texto, NumberStyles.None, cultureInfo, Numero) Then Return ValidationResult.ValidResult
        Return New ValidationResult(False, "Informe um código numérico inteiro.")
    End Function

End Class

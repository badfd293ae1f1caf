Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Controls

''' <summary>
''' Validation rule of an e-mail field bound in XAML: blank, or one address of the form name@domain.
''' </summary>
Public Class Valida_Email
    Inherits ValidationRule

    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        Dim Texto = Convert.ToString(value).Trim()
        If Texto = "" OrElse Regex.IsMatch(Texto, "^[^@\s]+@[^@\s]+\.[^@\s]+$") Then Return ValidationResult.ValidResult
        Return New ValidationResult(False, "E-mail inválido.")
    End Function

End Class

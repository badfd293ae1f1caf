Imports System.Globalization
Imports System.Windows.Controls

''' <summary>
''' Validation rule of a name field bound in XAML: the name may not be left blank.
''' </summary>
Public Class Valida_Nome
    Inherits ValidationRule

    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        If String.IsNullOrWhiteSpace(Convert.ToString(value)) Then Return New ValidationResult(False, "Informe o nome.")
        Return ValidationResult.ValidResult
    End Function

End Class

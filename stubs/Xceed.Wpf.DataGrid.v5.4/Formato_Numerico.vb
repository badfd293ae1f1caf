' Part of the stand-in for Xceed DataGrid for WPF: writes a number with the number of decimal places given beside it
' (DataGridNumericColumn's cells).
Friend Class Formato_Numerico
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        If values.Length < 1 OrElse values(0) Is Nothing OrElse values(0) Is DependencyProperty.UnsetValue Then Return ""
        Dim Numero As Decimal
        If Not Decimal.TryParse(System.Convert.ToString(values(0), culture), Globalization.NumberStyles.Any, culture, Numero) Then Return System.Convert.ToString(values(0), culture)
        Dim Casas As Integer = 2
        If values.Length > 1 AndAlso values(1) IsNot Nothing AndAlso values(1) IsNot DependencyProperty.UnsetValue Then
            Integer.TryParse(System.Convert.ToString(values(1), Globalization.CultureInfo.InvariantCulture), Casas)
        End If
        Return Numero.ToString("N" & Math.Max(0, Casas), Globalization.CultureInfo.CurrentCulture)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function

End Class

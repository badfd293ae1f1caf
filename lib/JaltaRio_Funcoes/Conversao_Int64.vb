Imports System.Globalization

''' <summary>A typed text read as a whole number (Int64): 0 when empty or not a number.</summary>
Public Module Conversao_Int64

    Public Function Eval(Valor As Object) As Long
        Dim Numero As Long
        If Long.TryParse(Convert.ToString(Valor, CultureInfo.CurrentCulture).Trim(), NumberStyles.Integer, CultureInfo.CurrentCulture, Numero) Then Return Numero
        Return 0
    End Function

End Module

Imports System.Globalization

''' <summary>A typed text read as a date and time (dd/MM/yyyy, optionally with the time): Nothing when it is not one.</summary>
Public Module Conversao_DateTime

    Public Function Eval(Valor As Object) As Date?
        Dim Data As Date
        If Date.TryParse(Convert.ToString(Valor, CultureInfo.CurrentCulture).Trim(), New CultureInfo("pt-BR"), DateTimeStyles.None, Data) Then Return Data
        Return Nothing
    End Function

End Module

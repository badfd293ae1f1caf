''' <summary>A period of the statement of results by periods: from the month of DataI to the month of DataF.</summary>
Public Class Periodos

    Public Property DataI As Date
    Public Property DataF As Date

    Public Overrides Function ToString() As String
        Return DataI.ToString("MM/yyyy") & " a " & DataF.ToString("MM/yyyy")
    End Function

End Class

''' <summary>
''' Plain holder for one currency's quote, date, name and symbol, displayed by its name.
''' </summary>
Public Class Movimento_Total_Outra_Moeda

    Public Property Valor_Cotacao As Double

    Public Property Data As Date

    Public Property Nome As String

    Public Property Simbolo As String

    Public Overrides Function ToString() As String
        Return Nome
    End Function
End Class

''' <summary>A quote of a currency as the report of quotes prints it.</summary>
Public Class Linha_Cotacao_Relatorio

    Public Property Moeda As String
    Public Property Data As Date?
    Public Property Cotacao As Decimal

End Class

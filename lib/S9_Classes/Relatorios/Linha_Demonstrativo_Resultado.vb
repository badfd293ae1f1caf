''' <summary>A line of the statement of results: a value of a group (revenue, costs, expenses, result) of a period, with its share of the revenue (in %).</summary>
Public Class Linha_Demonstrativo_Resultado

    Public Property Periodo As String
    Public Property Grupo As String
    Public Property Descricao As String
    Public Property Valor As Decimal
    Public Property Percentual As Decimal

End Class

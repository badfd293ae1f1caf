''' <summary>
''' A group of bars of a comparison chart: the month (its name) and year, the values of the entries and of the exits
''' in it, and the heights the chart draws their bars with (the values scaled to the chart).
''' </summary>
Public Class Grupo_Barras
    Public Property Mes As String
    Public Property Ano As Integer
    Public Property Entrada As Decimal
    Public Property Saida As Decimal
    Public Property Altura_Entrada As Double
    Public Property Altura_Saida As Double
End Class

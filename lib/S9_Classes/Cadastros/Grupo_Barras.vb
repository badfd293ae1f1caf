''' <summary>
''' A group of bars of a comparison chart: the month (its name) and year, and the values of the entries and of the exits
''' in it, drawn side by side.
''' </summary>
Public Class Grupo_Barras
    Public Property Mes As String
    Public Property Ano As Integer
    Public Property Entrada As Decimal
    Public Property Saida As Decimal
End Class

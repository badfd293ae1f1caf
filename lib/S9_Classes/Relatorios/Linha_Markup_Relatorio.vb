''' <summary>
''' A product in the markup report: its code and name, its price in the two tables compared (Preco1 the base, Preco2 the
''' price), the markup of Preco2 over Preco1 in per cent (none when the base is 0), the colour range it falls in (Faixa,
''' 1 to 5; 0 without markup) and the colour its line is printed on (Cor, when colours are printed).
''' </summary>
Public Class Linha_Markup_Relatorio

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Preco1 As Decimal
    Public Property Preco2 As Decimal
    Public Property Markup As Decimal?
    Public Property Faixa As Integer
    Public Property Cor As String

End Class

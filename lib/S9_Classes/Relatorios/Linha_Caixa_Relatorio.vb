''' <summary>
''' A line of the report of a cash register: a settlement of the register (money in or out) or, by
''' final date, a day with what came in and went out and the money in the register at its end.
''' </summary>
Public Class Linha_Caixa_Relatorio

    Public Property Data As Date
    Public Property Ordem_Movimento As Integer
    Public Property Tipo As String
    Public Property Entradas As Decimal
    Public Property Saidas As Decimal
    Public Property Outros As Decimal
    Public Property Saldo As Decimal

End Class

''' <summary>A line of the general financial report: its group (receivables, payables, bank balances), what it adds up and the value.</summary>
Public Class Linha_Financeiro_Geral

    Public Property Grupo As String
    Public Property Descricao As String
    Public Property Quantidade As Integer
    Public Property Valor As Decimal

End Class

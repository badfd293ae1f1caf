''' <summary>A quote of the quote statistics (Quantidade 1), or a seller's quotes added up (their count, total and average).</summary>
Public Class Linha_Orcamento_Relatorio

    Public Property Vendedor As String
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Quantidade As Integer
    Public Property Valor As Decimal
    Public Property Media As Decimal

End Class

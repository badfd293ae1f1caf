''' <summary>A movement of a lot: its date, kind, sequence, customer or supplier, quantity and the lot's balance after it.</summary>
Public Class Linha_Movimentacao_Lote

    Public Property Data As Date?
    Public Property Tipo As String
    Public Property Sequencia As Integer
    Public Property Cli_For As String
    Public Property Quantidade As Decimal
    Public Property Saldo As Decimal

End Class

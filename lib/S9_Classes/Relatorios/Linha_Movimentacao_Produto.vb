''' <summary>
''' A movement of a product as the product movement report prints it: its date, sequence, kind, operation, customer or
''' supplier, the quantity it brought in or took out, the unit price, the stock after it and, for price changes, the
''' unit price of the movement of the same kind before it.
''' </summary>
Public Class Linha_Movimentacao_Produto

    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Tipo As String
    Public Property Operacao As String
    Public Property Cli_For As String
    Public Property Ordem_Cli_For As Integer
    Public Property Ordem_Operacao As Integer
    Public Property Entrada As Decimal
    Public Property Saida As Decimal
    Public Property Quantidade As Decimal
    Public Property Preco_Unitario As Decimal
    Public Property Preco_Total As Decimal
    Public Property Saldo As Decimal
    Public Property Preco_Anterior As Decimal
    Public Property Variacao_Percentual As Decimal

End Class

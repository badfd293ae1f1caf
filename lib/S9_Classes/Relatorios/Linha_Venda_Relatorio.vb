''' <summary>An item sold (or a serial number sold, in the report of series) in the sales report.</summary>
Public Class Linha_Venda_Relatorio

    Public Property Operacao As String
    Public Property Data As Date
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Serie As String
    Public Property Quantidade As Decimal
    Public Property Total As Decimal

End Class

''' <summary>A product of the report of a transfer between branches.</summary>
Public Class Linha_Transferencia_Relatorio
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Preco_Unitario As Decimal
    Public Property Valor_Total As Decimal
End Class

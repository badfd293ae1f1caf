''' <summary>An item of an open purchase order in the order form to the supplier.</summary>
Public Class Linha_Pedido_Fornecedor

    Public Property Pedido As String
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Saldo As Decimal
    Public Property Custo_Unitario As Decimal
    Public Property Total As Decimal

End Class

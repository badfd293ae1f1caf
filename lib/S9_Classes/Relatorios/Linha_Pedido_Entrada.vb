''' <summary>An item of a purchase order (or, in the synthetic report, a whole order) in the purchase orders report.</summary>
Public Class Linha_Pedido_Entrada
    Public Property Sequencia As Integer
    Public Property Pedido As String
    Public Property Fornecedor As String
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Saldo As Decimal
    Public Property Custo_Unitario As Decimal
    Public Property Total As Decimal
    ''' <summary>The order's goods came in by an entry (received in part, or imported), which undid the order.</summary>
    Public Property Recebido As Boolean
    ''' <summary>The order was cancelled.</summary>
    Public Property Cancelado As Boolean
End Class

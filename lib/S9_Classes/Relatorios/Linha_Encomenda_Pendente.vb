''' <summary>A pending customer order in the report of the pending orders: its supplier, customer, product and quantities.</summary>
Public Class Linha_Encomenda_Pendente

    Public Property Fornecedor As String
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Quantidade_Disponivel As Decimal
    Public Property Data_Pedido_Fornecedor As Date?

End Class

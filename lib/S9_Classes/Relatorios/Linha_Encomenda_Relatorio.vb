''' <summary>A customer order in the report of the customer orders: its customer, product, quantity, situation and supplier.</summary>
Public Class Linha_Encomenda_Relatorio

    Public Property Cliente As String
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Situacao As String
    Public Property Fornecedor As String
    Public Property Data_Pedido_Fornecedor As Date?

End Class

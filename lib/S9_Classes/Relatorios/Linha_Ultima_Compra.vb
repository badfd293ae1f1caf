''' <summary>A product of the report of the last purchases: its last purchase, from whom, how many and at what price.</summary>
Public Class Linha_Ultima_Compra
    Public Property Ordem_Prod_Serv As Integer
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Fornecedor As String
    Public Property Quantidade As Decimal
    Public Property Preco_Unitario As Decimal
    ''' <summary>The product's cost (or price) in the table chosen, when shown.</summary>
    Public Property Custo As Decimal
End Class

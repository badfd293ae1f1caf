''' <summary>A product of the report of the products to buy: its stock in the branch against its minimum and ideal stock.</summary>
Public Class Linha_Produto_Comprar

    Public Property Ordem_Prod_Serv As Integer
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Fornecedores As String
    Public Property Estoque As Decimal
    Public Property Estoque_Minimo As Decimal
    Public Property Estoque_Ideal As Decimal
    ''' <summary>What the stock lacks to reach the ideal stock.</summary>
    Public Property Abaixo_Ideal As Decimal
    ''' <summary>What is still to receive of the purchase orders made in the period asked.</summary>
    Public Property Pedidos As Decimal
    ''' <summary>What was sold in the period asked, and month by month when asked.</summary>
    Public Property Vendas As Decimal
    Public Property Vendas_Meses As String
    ''' <summary>The quantity to buy: what lacks to the ideal stock less what is already ordered.</summary>
    Public Property Quantidade As Decimal

End Class

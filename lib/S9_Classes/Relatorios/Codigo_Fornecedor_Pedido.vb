''' <summary>One of the six codes a product keeps for its suppliers (Cod_Fornec1 to Cod_Fornec6), printed instead of the product's own code.</summary>
Public Class Codigo_Fornecedor_Pedido

    Public Property Numero As Integer
    Public Property Nome_Tipo As String

End Class

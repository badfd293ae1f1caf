''' <summary>A pending customer order in the notice to the customers: the customer, the product ordered, the quantities and its price.</summary>
Public Class Linha_Aviso_Cliente

    Public Property Cliente As String
    Public Property Cidade As String
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Quantidade_Disponivel As Decimal
    Public Property Preco As Decimal
    Public Property Total As Decimal

End Class

''' <summary>
''' An item of a future-delivery sale in its report: the sale, its customer, the product (with its colour, size or
''' edition), the quantity sold, delivered and still to deliver, the item's total and the value still to deliver.
''' </summary>
Public Class Linha_Venda_Entrega_Futura

    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Quantidade_Entregue As Decimal
    Public Property Quantidade_Pendente As Decimal
    Public Property Valor_Total As Decimal
    Public Property Valor_Pendente As Decimal

End Class

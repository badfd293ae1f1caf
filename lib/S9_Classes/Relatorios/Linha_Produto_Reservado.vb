''' <summary>An item of a reservation of goods: the reservation (date, number, customer) and the product reserved.</summary>
Public Class Linha_Produto_Reservado

    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Valor As Decimal

End Class

''' <summary>An item given back in an exchange: the return (date, number, customer) and the product with its quantity and value.</summary>
Public Class Linha_Troca_Relatorio

    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Valor As Decimal

End Class

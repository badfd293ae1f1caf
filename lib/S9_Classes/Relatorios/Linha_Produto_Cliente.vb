''' <summary>A product bought by a customer in the period: the quantity and value of the sales of it to him.</summary>
Public Class Linha_Produto_Cliente

    Public Property Cliente As String
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Total As Decimal

End Class

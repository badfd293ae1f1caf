''' <summary>A product a product is fractioned into: how many of it one unit of the fractioned product gives (Quantidade).</summary>
Public Class Produto_Fracionado

    Public Property Ordem As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Quantidade As Decimal

End Class

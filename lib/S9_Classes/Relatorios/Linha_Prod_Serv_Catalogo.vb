''' <summary>A product in the product catalogue: its code, name, price in the price table chosen and bar code.</summary>
Public Class Linha_Prod_Serv_Catalogo

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Preco As Decimal
    Public Property Codigo_Barras As String

End Class

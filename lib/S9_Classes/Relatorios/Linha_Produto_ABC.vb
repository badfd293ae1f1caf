''' <summary>A product in the ABC curve of the products sold: its quantity and value sold, its share and its class.</summary>
Public Class Linha_Produto_ABC

    Public Property Ordem_Prod_Serv As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Quantidade As Decimal
    Public Property Total As Decimal
    Public Property Percentual As Decimal
    Public Property Percentual_Acumulado As Decimal
    Public Property Curva As String

End Class

''' <summary>A product as the analytic report of sales over several periods prints it: what was sold of it in a period.</summary>
Public Class Linha_Venda_Periodo_Produto

    Public Property Periodo As String
    Public Property Produto As String
    ''' <summary>The product's code (or the supplier code shown in its place) and name.</summary>
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Quantidade As Decimal
    Public Property Valor As Decimal

End Class

''' <summary>A product as the analytic report of sales over several periods prints it: what was sold of it in a period.</summary>
Public Class Linha_Venda_Periodo_Produto

    Public Property Periodo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Valor As Decimal

End Class

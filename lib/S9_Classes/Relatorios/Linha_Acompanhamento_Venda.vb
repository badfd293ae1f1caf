''' <summary>
''' A product in the sales follow-up: how much of it was sold in the period and for how much, what that quantity is
''' worth by the reference chosen (a price table, the cost price or the average cost), the difference and its share.
''' </summary>
Public Class Linha_Acompanhamento_Venda

    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Valor_Vendido As Decimal
    Public Property Valor_Referencia As Decimal
    Public Property Diferenca As Decimal
    Public Property Percentual As Decimal

End Class

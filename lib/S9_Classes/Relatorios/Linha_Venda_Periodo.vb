''' <summary>A period as the synthetic report of sales over several periods prints it: the sales made in it and their value.</summary>
Public Class Linha_Venda_Periodo

    Public Property Periodo As String
    Public Property Vendas As Integer
    Public Property Valor As Decimal

End Class

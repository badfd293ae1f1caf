''' <summary>A month of a product's stock in the analytic stock report: the stock at its start, its entries and exits, the stock at its end.</summary>
Public Class Linha_Estoque_Mes

    Public Property Produto As String
    Public Property Mes As Integer
    Public Property Nome_Mes As String
    Public Property Saldo_Inicial As Decimal
    Public Property Entradas As Decimal
    Public Property Saidas As Decimal
    Public Property Saldo_Final As Decimal

End Class

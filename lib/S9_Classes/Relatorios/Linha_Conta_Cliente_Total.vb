''' <summary>
''' A customer's tab account summed up in the customer account report: its purchases and returns in the period, what
''' was paid of them and the balance they leave open.
''' </summary>
Public Class Linha_Conta_Cliente_Total

    Public Property Codigo_Cliente As String
    Public Property Nome_Cliente As String
    Public Property Compras As Decimal
    Public Property Devolucoes As Decimal
    Public Property Valor_Pago As Decimal
    Public Property Saldo As Decimal

End Class

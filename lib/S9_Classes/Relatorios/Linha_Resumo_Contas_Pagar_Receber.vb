''' <summary>A day of the daily summary of accounts: what falls due to receive and to pay, the day's balance and the balance so far.</summary>
Public Class Linha_Resumo_Contas_Pagar_Receber

    Public Property Data As Date
    Public Property Receber As Decimal
    Public Property Pagar As Decimal
    Public Property Saldo_Dia As Decimal
    Public Property Saldo_Acumulado As Decimal

End Class

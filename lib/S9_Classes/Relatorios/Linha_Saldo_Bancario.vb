''' <summary>A bank account with what came in and went out and its balance (released and blocked), as the report of bank balances prints it.</summary>
Public Class Linha_Saldo_Bancario

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Creditos As Decimal
    Public Property Debitos As Decimal
    Public Property Saldo As Decimal
    Public Property Saldo_Liberado As Decimal
    Public Property Saldo_Bloqueado As Decimal

End Class

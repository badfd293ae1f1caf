''' <summary>A customer or supplier with the credit still open in the branch, as the report of credit balances prints it.</summary>
Public Class Linha_Saldo_Credito

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Creditos As Integer
    Public Property Saldo As Decimal

End Class

''' <summary>A cash register as the report of cash balances prints it: what it holds of each kind.</summary>
Public Class Linha_Saldo_Caixa

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Dinheiro As Decimal
    Public Property Cartoes As Decimal
    Public Property Cheques As Decimal
    Public Property Vales As Decimal

    Public ReadOnly Property Total As Decimal
        Get
            Return Dinheiro + Cartoes + Cheques + Vales
        End Get
    End Property

End Class

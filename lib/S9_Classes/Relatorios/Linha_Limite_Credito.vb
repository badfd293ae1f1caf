''' <summary>A customer of the credit limit report: its limit, what it owes on open receivables and cheques, what is left.</summary>
Public Class Linha_Limite_Credito
    Public Property Ordem As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Limite As Decimal
    Public Property Contas_Receber As Decimal
    Public Property Cheques As Decimal

    ''' <summary>The part of the limit in use: what is owed on accounts and cheques.</summary>
    Public ReadOnly Property Utilizado As Decimal
        Get
            Return Contas_Receber + Cheques
        End Get
    End Property

    ''' <summary>What is left of the limit (negative when more is owed than the limit).</summary>
    Public ReadOnly Property Disponivel As Decimal
        Get
            Return Limite - Utilizado
        End Get
    End Property
End Class

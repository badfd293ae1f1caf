''' <summary>A customer's tab account closed: the customer, the receivable it became, its value and the quantity closed.</summary>
Public Class Linha_Fechamento_Conta_Caderno

    Public Property Cliente_Codigo As String
    Public Property Cliente_Nome As String
    Public Property Conta_Cliente_Codigo As String
    Public Property Conta_Cliente_Ordem As Integer
    Public Property Sequencia_Conta As Integer = 1
    Public Property Total_Valor_Conta As Decimal
    Public Property Total_Peso_Conta As Decimal

End Class

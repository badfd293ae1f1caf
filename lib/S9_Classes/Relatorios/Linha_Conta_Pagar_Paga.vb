''' <summary>
''' An account to pay or paid in its report (or, summed, a supplier's accounts): the supplier, the description, the
''' issue, due and payment dates, the value, what was paid and the cost centre and account plan it is booked to.
''' </summary>
Public Class Linha_Conta_Pagar_Paga

    Public Property Fornecedor As String
    Public Property Descricao As String
    Public Property Emissao As Date?
    Public Property Vencimento As Date?
    Public Property Pagamento As Date?
    Public Property Valor As Decimal
    Public Property Valor_Pago As Decimal
    Public Property Centro_Custo As String
    Public Property Plano_Contas As String
    Public Property Contas As Integer

End Class

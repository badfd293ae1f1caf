''' <summary>
''' An account to receive or received in its report (or, summed, a customer's accounts): the customer, the description,
''' the issue, due and payment dates, the value and what was received.
''' </summary>
Public Class Linha_Conta_Receber_Recebida

    Public Property Cliente As String
    ''' <summary>The customer's code and name (the customers' order).</summary>
    Public Property Codigo_Cliente As String
    Public Property Nome_Cliente As String
    Public Property Descricao As String
    Public Property Emissao As Date?
    Public Property Vencimento As Date?
    Public Property Pagamento As Date?
    Public Property Valor As Decimal
    Public Property Valor_Recebido As Decimal
    Public Property Contas As Integer

End Class

''' <summary>
''' An entry of a customer's tab account in the customer account report: its customer, date, sale, description, whether
''' a purchase or a return, its value, what was paid of it and what it leaves open (a return's counts against the account).
''' </summary>
Public Class Linha_Conta_Cliente

    Public Property Cliente As String
    Public Property Codigo_Cliente As String
    Public Property Nome_Cliente As String
    Public Property Data_Emissao As Date?
    Public Property Sequencia As String
    Public Property Descricao As String
    Public Property Operacao As String
    Public Property Valor As Decimal
    Public Property Valor_Pago As Decimal
    Public Property Data_Pagamento As Date?
    Public Property Saldo As Decimal

End Class

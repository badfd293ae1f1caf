''' <summary>
''' A collection step of an overdue account in the collection report: the customer, the account (its description,
''' due date, value and days overdue), the step, when it was due and whether and when it was done, with its history.
''' </summary>
Public Class Linha_Cobranca_Relatorio

    Public Property Cliente As String
    Public Property Conta As String
    Public Property Vencimento As Date?
    Public Property Valor As Decimal
    Public Property Dias_Atraso As Integer
    Public Property Passo As String
    Public Property Data_Prevista As Date?
    Public Property Situacao As String
    Public Property Data_Conclusao As Date?
    Public Property Historico As String

End Class

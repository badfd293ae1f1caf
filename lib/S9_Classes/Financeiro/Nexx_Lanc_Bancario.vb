''' <summary>
''' A line of a bank statement file (the detail records, segment E, of the FEBRABAN 240-position statement for bank
''' reconciliation the bank's file service delivers): its date, value (below zero: a debit), document and history.
''' </summary>
Public Class Nexx_Lanc_Bancario

    Public Property Data_Lancamento As Date?
    Public Property Valor As Decimal
    Public Property Numero_Documento As String
    Public Property Descricao As String

End Class

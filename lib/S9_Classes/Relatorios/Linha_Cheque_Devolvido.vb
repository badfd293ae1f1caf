''' <summary>A line of the report of returned cheques to receive: the charge made again to a customer for a returned cheque.</summary>
Public Class Linha_Cheque_Devolvido
    Public Property Codigo_Cliente As String
    Public Property Cliente As String
    Public Property Cheque_Numero As String
    Public Property Data_Devolucao As Date?
    Public Property Data_Vencimento As Date?
    Public Property Valor_Cheque As Decimal
    Public Property Valor_Total As Decimal
End Class

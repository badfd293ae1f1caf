''' <summary>An overdue receivable in the report of the customers in arrears: its customer and its data, with the days it is late.</summary>
Public Class Linha_Cliente_Atraso

    Public Property Cliente As String
    Public Property Descricao As String
    Public Property Data_Emissao As Date?
    Public Property Data_Vencimento As Date?
    Public Property Dias_Atraso As Integer
    Public Property Valor_Total As Decimal

End Class

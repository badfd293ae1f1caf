''' <summary>A cheque received, in the report of the cheques by issue: the group it is printed under and its data.</summary>
Public Class Linha_Cheque_Relatorio

    Public Property Grupo As String
    Public Property Cliente As String
    Public Property Numero As String
    Public Property Data_Emissao As Date?
    Public Property Data_Vencimento As Date?
    Public Property Situacao As String
    Public Property Valor_Total As Decimal

End Class

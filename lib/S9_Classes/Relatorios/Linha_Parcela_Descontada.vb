''' <summary>A line of the report of discounted or custodied cheques and instalments.</summary>
Public Class Linha_Parcela_Descontada
    Public Property Numero As String
    Public Property Cliente As String
    Public Property Fornecedor As String
    Public Property Data_Emissao As Date?
    Public Property Data_Vencimento As Date?
    Public Property Situacao As String
    Public Property Valor_Total As Decimal
End Class

''' <summary>An entry of a bank account in the report of bank entries and cheques.</summary>
Public Class Linha_Lancamento_Bancario
    Public Property Conta As String
    Public Property Data_Emissao As Date?
    Public Property Documento As String
    Public Property Descricao As String
    Public Property Credito As Decimal
    Public Property Debito As Decimal
    Public Property Consolidado As Boolean
End Class

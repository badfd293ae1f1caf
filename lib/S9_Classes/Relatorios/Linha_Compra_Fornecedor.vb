''' <summary>A purchase in the report of purchases by supplier (or, in the synthetic report, the sum of a supplier's purchases).</summary>
Public Class Linha_Compra_Fornecedor

    Public Property Fornecedor As String
    Public Property Data As Date?
    Public Property Sequencia As Integer?
    Public Property Documento As String
    Public Property Quantidade As Integer
    Public Property Total As Decimal

End Class

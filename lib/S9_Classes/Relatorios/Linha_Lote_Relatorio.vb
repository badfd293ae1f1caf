''' <summary>A line of the lots report: a lot of a product in a branch, its dates and the quantity it holds.</summary>
Public Class Linha_Lote_Relatorio
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Lote As String
    Public Property Data_Fabricacao As Date?
    Public Property Data_Validade As Date?
    Public Property Quantidade As Decimal
End Class

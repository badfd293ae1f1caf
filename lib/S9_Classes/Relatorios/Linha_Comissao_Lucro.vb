''' <summary>A sale under its seller in the commissions by profit: sold for, cost, profit and the commission on the profit.</summary>
Public Class Linha_Comissao_Lucro
    Public Property Vendedor As String
    Public Property Sequencia As Integer
    Public Property Data As Date?
    Public Property Cliente As String
    Public Property Venda As Decimal
    Public Property Custo As Decimal
    Public Property Lucro As Decimal
    Public Property Comissao As Decimal
End Class

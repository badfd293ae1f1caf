''' <summary>A salesperson with the value of his sales and the commission he earns on them in the period.</summary>
Public Class Linha_Comissao_Resumo_Vendedor
    Public Property Vendedor As String
    Public Property Vendas As Decimal
    Public Property Comissao As Decimal
End Class

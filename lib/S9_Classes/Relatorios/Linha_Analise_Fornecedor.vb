''' <summary>A product of a supplier in the analysis of the suppliers: what it sold, cost and earned, and its table price.</summary>
Public Class Linha_Analise_Fornecedor

    Public Property Fornecedor As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Venda As Decimal
    Public Property Custo_Unitario As Decimal
    Public Property Custo As Decimal
    Public Property Lucro As Decimal
    Public Property Margem As Decimal
    Public Property Preco_Tabela As Decimal

End Class

''' <summary>A branch (or the others summed up) with what it sold in the period and its share of the total (in %).</summary>
Public Class Item_Relatorio_Comparativo_Vendas

    Public Property Ordem_Filial As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Quantidade As Integer
    Public Property Valor_Vendido As Decimal
    Public Property Percentual As Decimal

End Class

''' <summary>What a branch bought (entries) and sold (exits) in a month.</summary>
Public Class Item_Relatorio_Comparativo_Vendas_Compras

    Public Property Mes As Integer
    Public Property Ano As Integer
    Public Property Valor_Entrada As Decimal
    Public Property Valor_Saida As Decimal

End Class

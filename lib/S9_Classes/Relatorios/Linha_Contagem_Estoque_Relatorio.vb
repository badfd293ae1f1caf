''' <summary>A product of the report of a stock count: what the stock held, what was counted and the difference.</summary>
Public Class Linha_Contagem_Estoque_Relatorio
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Qtde_Existente As Decimal
    Public Property Qtde_Digitada As Decimal
    Public Property Diferenca As Decimal
    ''' <summary>The difference valued at the product's unit value in the table chosen.</summary>
    Public Property Valor_Diferenca As Decimal
End Class

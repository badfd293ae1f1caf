''' <summary>
''' One customer in the reports of sales by customer: how many sales and their value, the share of
''' the period's total, the share summed down the list (from the largest customer) and the ABC class.
''' </summary>
Public Class Linha_Vendas_Cliente

    Public Property Ordem_Cli_For As Integer
    Public Property Cidade As String
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Quantidade As Integer
    Public Property Total As Decimal
    Public Property Percentual As Decimal
    Public Property Percentual_Acumulado As Decimal
    Public Property Curva As String

End Class

''' <summary>
''' The sales of a group of the profitability report (a class, subclass, group, family, manufacturer, product or
''' seller): what was sold, what it cost, the profit and its share of the sales.
''' </summary>
Public Class Linha_Lucratividade

    Public Property Grupo As String
    Public Property Quantidade As Decimal
    Public Property Venda As Decimal
    Public Property Custo As Decimal
    Public Property Lucro As Decimal
    Public Property Margem As Decimal

End Class

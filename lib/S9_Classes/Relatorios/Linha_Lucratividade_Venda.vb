''' <summary>
''' A sale (or one item of it, Produto) in the report of profitability per sale: its date, number, customer and
''' seller, what it was sold for, what it cost, the profit and the margin on the sale.
''' </summary>
Public Class Linha_Lucratividade_Venda

    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Vendedor As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Venda As Decimal
    Public Property Custo As Decimal
    Public Property Lucro As Decimal
    Public Property Margem As Decimal

End Class

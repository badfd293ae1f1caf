''' <summary>A line of the entries / exits report: one movement, or one item of it in the report by product.</summary>
Public Class Linha_Entradas_Saidas_Relatorio
    Public Property Ordem_Movimento As Integer
    Public Property Sequencia As Integer
    Public Property Data As Date
    Public Property Ordem_Cli_For As Integer
    Public Property Nome_Cli_For As String = ""
    Public Property Natureza As String = ""
    Public Property Valor_Total As Decimal
    Public Property Codigo_Prod_Serv As String = ""
    Public Property Nome_Prod_Serv As String = ""
    Public Property Quantidade As Decimal
    Public Property Preco_Unitario As Decimal
    Public Property Preco_Total As Decimal
End Class

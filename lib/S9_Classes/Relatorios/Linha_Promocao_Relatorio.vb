''' <summary>A product's promotion (branch, price table, period and price) as the report of promotional products prints it.</summary>
Public Class Linha_Promocao_Relatorio

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Filial As String
    Public Property Tabela As String
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    Public Property Preco As Decimal

End Class

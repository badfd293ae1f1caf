''' <summary>A product of the products register report: its code (or the code printed in its place), name and the columns asked for.</summary>
Public Class Linha_Prod_Serv_Relatorio

    Public Property Ordem_Prod_Serv As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Codigo_Adicional As String
    Public Property Preco As Decimal
    Public Property Localizacao As String
    Public Property Data_Cadastro As Date?
    Public Property Ultima_Compra As Date?
    Public Property Preco_Ultima_Compra As Decimal

End Class

''' <summary>A product of the report of the products without movement: its stock in the branch and its last sale and purchase.</summary>
Public Class Linha_Produto_Sem_Movimentacao

    Public Property Ordem_Prod_Serv As Integer
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Data_Cadastro As Date?
    Public Property Estoque As Decimal
    Public Property Ultima_Venda As Date?
    Public Property Ultima_Compra As Date?

End Class

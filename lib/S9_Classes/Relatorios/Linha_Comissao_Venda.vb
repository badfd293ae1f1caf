''' <summary>A sale under one of its sellers, with the commission he earns on it.</summary>
Public Class Linha_Comissao_Venda
    Public Property Vendedor As String
    Public Property Sequencia As Integer
    Public Property Data As Date?
    Public Property Cliente As String
    Public Property Comissionado As String
    Public Property Forma As String
    Public Property Produtos As Decimal
    Public Property Servicos As Decimal
    Public Property Comissao As Decimal
End Class

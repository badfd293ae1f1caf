''' <summary>A credit of the report of the credits of customers (or suppliers) with the company.</summary>
Public Class Linha_Credito_Cliente
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Data_Emissao As Date?
    Public Property Descricao As String
    Public Property Valor As Decimal
    Public Property Utilizado As Decimal
    Public Property Saldo As Decimal
End Class

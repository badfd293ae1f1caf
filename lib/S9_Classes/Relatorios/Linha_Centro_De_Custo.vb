''' <summary>An account to pay charged to a cost centre (or a centre's total), as the report of cost centres prints it.</summary>
Public Class Linha_Centro_De_Custo

    Public Property Centro_Custo As String
    Public Property Data As Date?
    Public Property Descricao As String
    Public Property Contas As Integer = 1
    Public Property Valor As Decimal

End Class

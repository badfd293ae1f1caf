''' <summary>The stock of a product in one branch, in the report of the distribution of the stock over the branches.</summary>
Public Class Linha_Distribuicao

    Public Property Produto As String
    Public Property Filial As String
    Public Property Estoque As Decimal

End Class

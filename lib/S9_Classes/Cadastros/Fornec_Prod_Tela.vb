''' <summary>A supplier of a product as the suppliers tab of the product register lists it.</summary>
Public Class Fornec_Prod_Tela
    Public Property Ordem_Fornecedor As Integer
    Public Property Codigo_Fornecedor As Long
    Public Property Nome_Fornecedor As String
    Public Property Fone1 As String
    Public Property Fone2 As String
End Class

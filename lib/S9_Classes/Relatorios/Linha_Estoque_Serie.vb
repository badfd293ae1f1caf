''' <summary>A serial number in stock, with its product, in the report of the stock of serial products.</summary>
Public Class Linha_Estoque_Serie

    Public Property Produto As String
    Public Property Serie As String

End Class

''' <summary>A form of receipt of a seller's sales (or, in the summary, the seller's whole).</summary>
Public Class Linha_Tipo_Recebimento_Vendedor
    Public Property Vendedor As String
    Public Property Tipo As String
    Public Property Valor As Decimal
    Public Property Percentual As Decimal
End Class

''' <summary>A sale with discount: its values before and after the discounts and the seller.</summary>
Public Class Linha_Venda_Desconto

    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Vendedor As String
    Public Property Valor_Bruto As Decimal
    Public Property Desconto As Decimal
    Public Property Percentual As Decimal
    Public Property Total As Decimal

End Class

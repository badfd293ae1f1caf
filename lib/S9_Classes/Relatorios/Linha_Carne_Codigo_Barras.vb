''' <summary>An installment of a payment booklet: its number among the installments, due date, value, customer and the code its bar code carries (the account's key).</summary>
Public Class Linha_Carne_Codigo_Barras

    Public Property Parcela As String
    Public Property Vencimento As Date?
    Public Property Valor As Decimal
    Public Property Cliente As String
    Public Property Documento As String
    Public Property Codigo_Barras As String

End Class

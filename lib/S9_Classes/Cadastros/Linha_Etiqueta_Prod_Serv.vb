''' <summary>
''' A product label as printed: its code, name, colour, size, lot and lot expiry, the price of the price table chosen,
''' the bar code and the text laid out for it.
''' </summary>
Public Class Linha_Etiqueta_Prod_Serv
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Cor As String
    Public Property Tamanho As String
    Public Property Lote As String
    Public Property Data_Validade_Lote As Date?
    Public Property Preco As Decimal
    Public Property Codigo_Barras As String
    Public Property Texto As String
End Class

''' <summary>
''' A product or service as the stock detail screen reads it: its key, name, kind and the decimal places of its
''' quantities (a product row, or the product row of a search).
''' </summary>
Public Interface IProd_Serv
    ReadOnly Property Ordem As Integer
    ReadOnly Property Nome As String
    ReadOnly Property Tipo As String
    ReadOnly Property Qtde_Fracionada_Casas_Decimais As Decimal
End Interface

''' <summary>
''' A line of the freight reports: the values of a freight (carrier or own fleet) for a state, calculated by item
''' (first and additional item, order, to the capital and the interior) or by weight (one line per weight range).
''' </summary>
Public Class Linha_Frete_Relatorio
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Inativo As Boolean
    Public Property Estado As String
    Public Property Capital As String
    Public Property Tipo_Calculo As String
    Public Property Capital_Item_Primeiro As Decimal
    Public Property Capital_Item_Adicional As Decimal
    Public Property Interior_Item_Primeiro As Decimal
    Public Property Interior_Item_Adicional As Decimal
    Public Property Capital_Encomenda As Decimal
    Public Property Interior_Encomenda As Decimal
    Public Property Peso_Inicial As Decimal
    Public Property Peso_Final As Decimal
    Public Property Valor_Primeiro As Decimal
    Public Property Valor_Adicional As Decimal
End Class

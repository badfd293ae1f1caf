''' <summary>
''' A product of the inventory with its stock at the date, the unit value chosen and their product, and with the
''' layouts of purchases the date and unit price of its last three purchases; or a class with its products added up.
''' </summary>
Public Class Linha_Inventario_Relatorio

    Public Property Ordem As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Classe As String
    Public Property Estoque As Decimal
    Public Property Valor_Unitario As Decimal
    Public Property Valor_Total As Decimal
    Public Property Data_Compra1 As Date?
    Public Property Preco_Compra1 As Decimal?
    Public Property Data_Compra2 As Date?
    Public Property Preco_Compra2 As Decimal?
    Public Property Data_Compra3 As Date?
    Public Property Preco_Compra3 As Decimal?

End Class

''' <summary>
''' A seller in the sales goals report: the goal, what was sold in the sales days, the share reached, what is still
''' missing and what must be sold each remaining day to reach it.
''' </summary>
Public Class Linha_Meta_Venda

    Public Property Vendedor As String
    Public Property Meta As Decimal
    Public Property Vendido As Decimal
    Public Property Percentual As Decimal
    Public Property Falta As Decimal
    Public Property Por_Dia As Decimal

End Class

''' <summary>
''' A product in the third-party stock follow-up: what was in third-party stock before the period, what went in and
''' came out of it in the period, and what is left at its end.
''' </summary>
Public Class Linha_Acompanhamento_Estoque

    Public Property Codigo As String
    Public Property Produto As String
    Public Property Saldo_Inicial As Decimal
    Public Property Entradas As Decimal
    Public Property Saidas As Decimal
    Public Property Saldo_Final As Decimal

End Class

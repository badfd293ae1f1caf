''' <summary>A form of receipt with what the sales received in it and its share of the total (in %).</summary>
Public Class Linha_Tipo_Recebimento

    Public Property Tipo As String
    Public Property Valor As Decimal
    Public Property Percentual As Decimal

End Class

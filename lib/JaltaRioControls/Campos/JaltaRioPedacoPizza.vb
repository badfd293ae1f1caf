''' <summary>Uma fatia do gráfico JaltaRioPizza: o valor e a descrição que a legenda mostra.</summary>
Public Class JaltaRioPedacoPizza
    Public Property Valor As Decimal
    Public Property Descricao As String

    Public Overrides Function ToString() As String
        Return Descricao
    End Function
End Class

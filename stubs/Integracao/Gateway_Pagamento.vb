' Stand-in for the payment gateway integration (an outside payment service, not rebuilt here): no gateway is
' connected, so it never has messages pending for a sale.
Public Class Gateway_Pagamento

    ''' <summary>The messages the payment gateway holds for the sale being closed; empty: none.</summary>
    Public Shared Function Vefica_Mensagens() As String
        Return ""
    End Function

End Class
